using System.Globalization;

namespace Prinotec
{
    /// <summary>
    /// A proxy of a property of a server object. Value and StrValue read the value from the server
    /// (primitives come back as CLR values) and setting them sends a "set" command.
    /// </summary>
    public class PlxProxyProperty : PlxProxyObject
    {
        private readonly PlxProxyObject owner_;
        private readonly string propName_;
        private object stagedValue_;
        private bool hasStagedValue_;

        internal PlxProxyProperty(PlxProxyServer server, string guid, string type, PlxProxyObject owner, string propName) :
            base(server, guid, type)
        {
            owner_ = owner;
            propName_ = propName;
        }

        /// <summary>
        /// The value of the property (the value given by the server for a staged input property).
        /// </summary>
        public object Value
        {
            get
            {
                var value = hasStagedValue_ ? stagedValue_ : server_.GetObjectProperty(owner_, propName_);
                // A property of a staged object comes back as a staged proxy carrying the value.
                return value is PlxProxyIPStaged staged ? staged.Value : value;
            }
            set { server_.SetObjectProperty(this, value); }
        }

        /// <summary>
        /// The value of the property as text.
        /// </summary>
        public string StrValue
        {
            get { return System.Convert.ToString(Value, CultureInfo.InvariantCulture); }
            set { server_.SetObjectProperty(this, value); }
        }

        internal void SetStagedIPValue(object value)
        {
            stagedValue_ = value;
            hasStagedValue_ = true;
        }
    }

    /// <summary>
    /// An input property of a staged (phase-dependent) object.
    /// </summary>
    public class PlxProxyIPStaged : PlxProxyProperty
    {
        internal PlxProxyIPStaged(PlxProxyServer server, string guid, string type, PlxProxyObject owner, string propName) :
            base(server, guid, type, owner, propName)
        { }
    }
}
