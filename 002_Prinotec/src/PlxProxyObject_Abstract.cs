using System;
using System.Dynamic;
using System.Linq;

namespace Prinotec
{
    /// <summary>
    /// This class acts as a proxy object for our Prinotec scripting server. Any operations performed on this object will be
    /// passed to the server.
    /// </summary>
    public abstract class PlxProxyObject_Abstract : DynamicObject
    {
        /// <summary>
        /// the server this object belongs to.
        /// </summary>
        protected PlxProxyServer server_;


        /// <summary>
        /// The guid that the server uses to identify this object.
        /// </summary>
        public string Guid { get; protected set; }

        /// <summary>
        /// The object's memberCache_. use the MemberCache property to retrieve it.
        /// </summary>
        internal MembersCache memberCache_ = null;


        /// <summary>
        /// Validates the object's members_ field by updating its cache, if not already done.
        /// The base function also looks up all the names of the server-side object and makes sure the key-value pair of all of
        /// them is present in the local member_ object.
        /// </summary>
        protected abstract void ValidateCache_();

        /// <summary>
        ///  Overload that allows this object to be converted to a string.
        /// </summary>
        /// <returns>the server-side type of this object.</returns>
        public abstract override string ToString();

        /// <summary>
        /// Property overload that allows any attributes and members of the server side object
        /// to be accessed like a property.
        /// </summary>
        /// <param name="binder">Provides information about the object that called the dynamic operation.</param>
        /// <param name="result">The result of the get operation. For example, if the method is called for a property, you can<br />
        /// assign the property value to result.</param>
        /// <returns>Returns true if the operation is successful; otherwise, false. If this method returns false,<br />
        /// the run-time binder of the language determines the behavior.</returns>
        public abstract override bool TryGetMember(GetMemberBinder binder, out object result);

        /// <summary>
        /// Method overload to allow functions of the server side object to be called as methods.
        /// </summary>
        /// <param name="binder">Provides information about the method operation.</param>
        /// <param name="args">Arguments to be passed to the server object.</param>
        /// <param name="result">The result of the function call.</param>
        /// <returns>Returns true if the operation is successful; otherwise, false. If this method returns false,
        /// the run-time binder of the language determines the behavior.</returns>
        public abstract override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result);

        /// <summary>
        /// init function
        /// </summary>
        /// <param name="server"> the server this object belongs to. </param>
        /// <param name="guid"> The guid that the server uses to identify this object. </param>
        protected PlxProxyObject_Abstract(PlxProxyServer server, string guid)
        {
            // The member cache starts as null and is filled the first time MemberCache is read.
            server_ = server;
            Guid = guid;
            memberCache_ = null;
        }

        /// <summary>
        /// Property that retrieves the object's member cache from the server, or if the object has already been cached
        /// returns that cache instead. 
        /// </summary>
        internal virtual MembersCache MemberCache
        {
            get
            {
                // Every read of MemberCache calls ValidateCache_ first, so subclasses decide
                // whether the server is asked again.
                ValidateCache_();
                return memberCache_;
            }
        }

        /// <summary>
        /// Gets an equivalent proxy object (with some other guid) wrappping the same OS object
        /// </summary>
        /// <param name="obj"> This is the object we are looking for an equivalent on stored in the server. If not set default is to look for equivalent of this object. </param>
        /// <returns> An equivalent objet. Throws error if object not found. </returns>
        public PlxProxyObject_Abstract GetEquivalent(PlxProxyObject_Abstract obj = null)
        {
            // With no argument, the lookup is done for this object itself.
            if (obj == null)
            {
                obj = this;
            }
            // The name is fetched by guid, and the object is then looked up again by that name.
            // This can return a proxy with a different guid for the same server object.
            string objName = server_.GetNameByGuid(obj.Guid);
            object equiv;
            // Any failure of the named lookup is turned into a MissingMemberException that names
            // the object.
            try {
                equiv = server_.GetNamedObject(objName);
            }
            catch {
                throw new MissingMemberException("Requested object " + objName + " is not present.");
            }

            // The cast throws InvalidCastException if the lookup returns something that is not a
            // proxy.
            return (PlxProxyObject_Abstract)equiv;
        }
    }
}
