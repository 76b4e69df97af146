using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Prinotec
{
    /// <summary>
    /// The proxyobject is a listable - it has an index - and therefore allows the listing of its child elements. e.g. proxyobject.Count
    /// </summary>
    public class PlxProxyObjectListable : PlxProxyObject, IPlxProxyListable, IEnumerable
    {
        /// <summary>
        /// Inits a PrinotecListableProxyObject.
        /// </summary>
        /// <param name="server">The PrinotecProxyServer this object belongs to.</param>
        /// <param name="guid">The GUID of this proxy object.</param>
        /// <param name="type">The server-side type of this object.</param>
        internal PlxProxyObjectListable(PlxProxyServer server, string guid, string type) :
            base(server, guid, type)
        { }

        /// <summary>
        /// If the object needs to contain values from the server, updates it with missing values.
        /// </summary>
        protected override void ValidateCache_()
        {
            // The base pass runs first so that entries it has already put in the member cache are
            // kept; the loop below only adds names that are still missing.
            base.ValidateCache_();

            // A failed count request is swallowed and treated as an empty list, so the object then
            // carries only its own members.
            var count = 0;
            try
            {
                count = this.Count;
            }
            catch (Exception)
            { }

            if (count > 0)
            {
                // Only the first item is inspected: its property names are taken as the column
                // names for the whole list, and each one becomes a list-wide property.
                var first_object = this[0];
                // A first item that is a plain value and not a proxy has no attributes to query,
                // so nothing more is added.
                if (! (first_object is PlxProxyObject_Abstract))
                    return;
                foreach (var prop in server_.GetObjectAttributes(first_object as PlxProxyObject_Abstract).Properties)
                {
                    var propName = prop.Key;
                    if (!memberCache_.Properties.ContainsKey(propName))
                    {
                        if (prop.Value is PlxProxyProperty)
                        {
                            // Staged IP properties get their own list type; every other property
                            // becomes an ordinary property list.
                            if (prop.Value is PlxProxyIPStaged)
                                memberCache_.Properties[propName] = new PlxStagedIPList(server_, this, propName);
                            else
                                memberCache_.Properties[propName] = new PlxPropertyList(server_, this, propName);
                        }
                    }
                }
            }
        }

        ///<summary>
        /// Returns ProxyObject of item at a given index in the list.
        /// </summary>
        public new object this[int index]
        {
            // Each index read goes through the server's listable cache, keyed by this object's
            // guid, the method and the index.
            get { return PlxProxyListable.GetByIndex(index, this, server_); }
            // The value is cast to dynamic so that the matching SetByIndex overload is picked at
            // run time from its actual type.
            set { PlxProxyListable.SetByIndex(index, (dynamic)value, this, server_); }
        }

        /// <summary>
        /// Gets ProxyObjects in a list between two given indices (inclusive).
        /// </summary>
        public List<PlxProxyObject> this[int start, int end] => PlxProxyListable.GetByIndex(start, end, this, server_);

        /// <summary>
        /// Gets the number of ProxyObjects in the Prinotec Proxy List.
        /// </summary>
        public int Count => PlxProxyListable.Count(this, server_);

        /// <summary>
        /// Gets an enumerator for the PrinotecProxyListable.
        /// </summary>
        /// <returns> The enumerator of the list </returns>
        public IEnumerator GetEnumerator()
        {
            // Enumeration is passed on to the shared listable helper, the same one the indexers
            // and Count use.
            return PlxProxyListable.GetEnumerator(this, this.server_);
        }
    }
}
