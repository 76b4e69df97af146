using System.Dynamic;

namespace Prinotec
{
    /// <summary>
    /// A command of a server object; invoking it sends the command to the server.
    /// </summary>
    public class PlxProxyMethod : DynamicObject
    {
        private readonly PlxProxyServer server_;
        private readonly PlxProxyObject_Abstract owner_;

        internal PlxProxyMethod(PlxProxyServer server, PlxProxyObject_Abstract owner, string name)
        {
            server_ = server;
            owner_ = owner;
            Name = name;
        }

        /// <summary>
        /// The command name as the server spells it.
        /// </summary>
        public string Name { get; }

        public override bool TryInvoke(InvokeBinder binder, object[] args, out object result)
        {
            result = server_.CallPlxObjectMethod(owner_, Name, args);
            return true;
        }
    }
}
