namespace Prinotec
{
    /// <summary>
    /// A proxy whose member cache is materialized on the client. The server resets it (through
    /// AddProxyToReset) every time its caches are cleared, so members are asked again afterwards.
    /// </summary>
    public abstract class PlxProxyObjectMaterial : PlxProxyObject_Abstract
    {
        /// <summary>
        /// Registers the proxy with its server unless <paramref name="register"/> is false; the
        /// global proxy passes false because it is made before the server's reset list exists.
        /// </summary>
        protected PlxProxyObjectMaterial(PlxProxyServer server, string guid, bool register = true) : base(server, guid)
        {
            if (register)
                server_.AddProxyToReset(this);
        }

        /// <summary>
        /// Drops the member cache, so the next access asks the server again.
        /// </summary>
        internal void ResetCache()
        {
            memberCache_ = null;
        }
    }
}
