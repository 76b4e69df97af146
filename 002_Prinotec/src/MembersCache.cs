using System;
using System.Collections.Generic;

namespace Prinotec
{
    /// <summary>
    /// The commands and properties of one server object, looked up without regard to case.
    /// Properties hold proxies, or property lists for listables.
    /// </summary>
    internal class MembersCache
    {
        internal MembersCache(PlxProxyServer server)
        { }

        internal Dictionary<string, PlxProxyMethod> Commands { get; } = new Dictionary<string, PlxProxyMethod>(StringComparer.OrdinalIgnoreCase);

        internal Dictionary<string, object> Properties { get; } = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
    }
}
