namespace Prinotec
{
    /// <summary>
    /// The global object of the server: the scope of global commands and named objects. It is made
    /// while the server is being constructed, before its caches exist, so it registers for cache
    /// resets only when its members are first fetched.
    /// </summary>
    public class PlxProxyGlobal : PlxProxyObject
    {
        /// <summary>
        /// The guid under which the server answers for its global object.
        /// </summary>
        internal const string GLOBAL_GUID = "";

        private bool registered_;

        internal PlxProxyGlobal(PlxProxyServer server) : base(server, GLOBAL_GUID, "PlxGlobal", false)
        { }

        protected override void ValidateCache_()
        {
            if (!registered_)
            {
                server_.AddProxyToReset(this);
                registered_ = true;
            }
            base.ValidateCache_();
        }
    }
}
