using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Prinotec
{
    /// <summary>
    /// The list requests of listable proxies: count, index and sublist (end exclusive).
    /// </summary>
    internal static class PlxProxyListable
    {
        internal static object GetByIndex(int index, IPlxProxyListable listable, PlxProxyServer server)
        {
            return server.CallListableMethod(listable, "index", index);
        }

        internal static List<PlxProxyObject> GetByIndex(int start, int end, IPlxProxyListable listable, PlxProxyServer server)
        {
            var items = server.CallListableMethod(listable, "sublist", start, end) as List<object>;
            return items == null ? new List<PlxProxyObject>() : items.Cast<PlxProxyObject>().ToList();
        }

        /// <summary>
        /// Sets the item at the index, which must be a property of the server, to the value.
        /// </summary>
        internal static void SetByIndex(int index, object value, IPlxProxyListable listable, PlxProxyServer server)
        {
            server.SetObjectProperty((PlxProxyObject)GetByIndex(index, listable, server), value);
        }

        internal static int Count(IPlxProxyListable listable, PlxProxyServer server)
        {
            return (int)server.CallListableMethod(listable, "count");
        }

        internal static IEnumerator GetEnumerator(IPlxProxyListable listable, PlxProxyServer server)
        {
            return GetByIndex(0, Count(listable, server), listable, server).GetEnumerator();
        }
    }
}
