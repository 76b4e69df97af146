using System.Collections.Generic;

namespace Prinotec
{
    /// <summary>
    /// Makes the proxies of a server and keeps one proxy per guid, so a server object seen twice
    /// gives the same proxy.
    /// </summary>
    internal class PlxProxyFactory
    {
        private readonly PlxProxyServer server_;
        private readonly Connection connection_;
        private readonly Dictionary<string, PlxProxyObject> proxies_ = new Dictionary<string, PlxProxyObject>();
        private PlxProxyGlobal global_;

        internal PlxProxyFactory(PlxProxyServer server, Connection connection)
        {
            server_ = server;
            connection_ = connection;
        }

        internal PlxProxyGlobal CreateGlobalProxy()
        {
            global_ = new PlxProxyGlobal(server_);
            proxies_[global_.Guid] = global_;
            return global_;
        }

        internal PlxProxyObject GetProxyObjectIfExists(string guid)
        {
            return proxies_.TryGetValue(guid, out var proxy) ? proxy : null;
        }

        /// <summary>
        /// A listable gives a list proxy ("Values" types a values proxy), a member of an owner a
        /// property proxy, anything else a plain object proxy.
        /// </summary>
        internal object CreateBritetorProxyObject(string guid, string type, bool isListable, string propName = null, PlxProxyObject owner = null)
        {
            var proxy = GetProxyObjectIfExists(guid);
            if (proxy != null)
                return proxy;
            if (isListable)
                proxy = type.StartsWith("Values") ? new PlxProxyObjectValues(server_, guid, type) : new PlxProxyObjectListable(server_, guid, type);
            else if (propName != null && owner != null)
                proxy = owner.PlxType.StartsWith("staged.") ? new PlxProxyIPStaged(server_, guid, type, owner, propName) : new PlxProxyProperty(server_, guid, type, owner, propName);
            else
                proxy = new PlxProxyObject(server_, guid, type);
            proxies_[guid] = proxy;
            return proxy;
        }

        /// <summary>
        /// A staged input property that carries its own value; it is not kept, as each phase gives
        /// its own.
        /// </summary>
        internal PlxProxyProperty CreateBritetorProxyProperty(string guid, string type, bool isListable, string propName)
        {
            return new PlxProxyIPStaged(server_, guid, type, null, propName);
        }

        internal PlxProxyMethod CreateBritetorProxyMethod(PlxProxyServer server, PlxProxyObject_Abstract owner, string cmdName)
        {
            return new PlxProxyMethod(server, owner, cmdName);
        }

        /// <summary>
        /// Forgets all proxies but the global one, which lives as long as the server.
        /// </summary>
        internal void ClearProxyObjectCache()
        {
            proxies_.Clear();
            proxies_[global_.Guid] = global_;
        }
    }
}
