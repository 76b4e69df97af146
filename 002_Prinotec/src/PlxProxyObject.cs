using System.Dynamic;
using System.Linq.Expressions;

namespace Prinotec
{
    /// <summary>
    /// A proxy of one server object. Its properties and commands come from the server's member
    /// list and are looked up without regard to case.
    /// </summary>
    public class PlxProxyObject : PlxProxyObjectMaterial
    {
        /// <summary>
        /// The server-side type of this object.
        /// </summary>
        private readonly string type_;

        internal PlxProxyObject(PlxProxyServer server, string guid, string type, bool register = true) : base(server, guid, register)
        {
            type_ = type;
        }

        /// <summary>
        /// The server-side type of this object.
        /// </summary>
        public string PlxType => type_;

        protected override void ValidateCache_()
        {
            if (memberCache_ == null || !server_.AllowCaching)
                memberCache_ = server_.GetObjectAttributes(this);
        }

        public override string ToString()
        {
            return type_;
        }

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            if (MemberCache.Properties.TryGetValue(binder.Name, out result))
                return true;
            if (MemberCache.Commands.TryGetValue(binder.Name, out var method))
            {
                result = method;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only server commands are invoked; for any other name this returns false, so a late
        /// binder falls back to reading the member.
        /// </summary>
        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            result = null;
            if (!MemberCache.Commands.TryGetValue(binder.Name, out var method))
                return false;
            result = server_.CallPlxObjectMethod(this, method.Name, args);
            return true;
        }

        public override bool TrySetMember(SetMemberBinder binder, object value)
        {
            if (!(MemberCache.Properties.TryGetValue(binder.Name, out var prop) && prop is PlxProxyProperty))
                return false;
            server_.SetObjectProperty((PlxProxyProperty)prop, value);
            return true;
        }

        /// <summary>
        /// Compares for (in)equality: a property by its value, any other proxy by its guid.
        /// </summary>
        public override bool TryBinaryOperation(BinaryOperationBinder binder, object arg, out object result)
        {
            object left = this is PlxProxyProperty p ? p.Value : this;
            object right = arg is PlxProxyProperty q ? q.Value : arg;
            result = null;
            if (binder.Operation != ExpressionType.Equal && binder.Operation != ExpressionType.NotEqual)
                return false;
            bool equal;
            if (left is PlxProxyObject_Abstract || right is PlxProxyObject_Abstract)
                equal = left is PlxProxyObject_Abstract a && right is PlxProxyObject_Abstract b && a.Guid == b.Guid;
            else
            {
                try { equal = (dynamic)left == (dynamic)right; }
                catch (Microsoft.CSharp.RuntimeBinder.RuntimeBinderException) { equal = Equals(left, right); }
            }
            result = binder.Operation == ExpressionType.Equal ? equal : !equal;
            return true;
        }
    }
}
