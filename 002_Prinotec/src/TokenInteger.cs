using Newtonsoft.Json.Linq;
using System.Dynamic;

namespace Prinotec
{
    // We override token types for additional functionality if necessary.

    internal class TokenInteger : TokenBase
    {
        public TokenInteger(JToken rawData) : base(rawData) { }

        /// <summary>
        /// "value" is returned as an int, not as a JToken. This throws if the token has no value
        /// member or the value cannot be converted to int.
        /// </summary>
        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            // The cost of converting these back to json tokens is more significant than evaluating these strings here
            if (binder.Name == "value")
            {
                result = ((JValue)DynamicMembers["value"]).ToObject<int>();
                return true;
            }
            return base.TryGetMember(binder, out result);
        }
    }
}
