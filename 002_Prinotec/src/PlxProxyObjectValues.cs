using System;
using System.Linq;

namespace Prinotec
{
    /// <summary>
    /// A special type ListProxyObject is what is returned by default when the PrinotecScriptingServer encounters a public C++ function that begins with "Values".
    /// </summary>
    public class PlxProxyObjectValues : PlxProxyObjectListable, IDisposable
    {
        /// <summary>
        /// Inits a PrinotecValuesProxyObject.
        /// </summary>
        /// <param name="server">The PrinotecProxyServer this object belongs to.</param>
        /// <param name="guid">The GUID of this proxy object.</param>
        /// <param name="type">The server-side type of this object.</param>
        internal PlxProxyObjectValues(PlxProxyServer server, string guid, string type) :
            base(server, guid, type)
        { }

        /// <summary>
        /// Deletes the Values from the server through the Dispose method (if not already deleted).
        /// In a using-statement, ensures values are deleted when leaving the statement.
        /// Always use Dispose() or a using-statement for object of this type to avoid memory leaks.
        /// </summary>
        public void Dispose()
        {
            // Delete is not a C# member of this class, so the call goes through dynamic dispatch
            // to TryInvokeMember, which sends it to the server.
            dynamic selfAsDynamic = this;
            // Every call sends a fresh Delete command; a second Dispose sends it again.
            selfAsDynamic.Delete();
        }
    }
}
