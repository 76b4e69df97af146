using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Linq;
using System.Dynamic;

namespace Prinotec
{
    /// <summary>
    /// Wraps the fields of a parsed command token as dynamic members. Real CLR properties take
    /// precedence over members of the same name.
    /// </summary>
    public abstract class TokenBase : DynamicObject
    {
        // Use this instead of "this" in this module to avoid code completion debugging issues.
        protected readonly dynamic self_;

        internal TokenBase(JToken rawData) : base()
        {
            self_ = this;
            DynamicMembers = new Dictionary<string, object>();
            foreach (var item in rawData)
            {
                var data = (JProperty)item;
                var value = data.Value;
                if (data.Name == "position")
                {
                    // Python SDK uses zero-indexed positions in tokens. To avoid confusion and load time costs from mapping,
                    // we load the raw positions as zero-indexed.
                    value = value.ToObject<int>() - 1;
                }
                DynamicMembers[data.Name] = value;
            }
        }

        /// <summary>
        /// The last covered index, inclusive. For example, position 4 with length 3 gives 6.
        /// </summary>
        public int EndPosition => self_.position + self_.length - 1;

        protected Dictionary<string, object> DynamicMembers { get; }

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            // A property that exists but holds null falls through to the dynamic member lookup.
            result = GetType().GetProperty(binder.Name)?.GetValue(this);
            return result != null || DynamicMembers.TryGetValue(binder.Name, out result);
        }

        // Provide an ability to print out the tokens' value in a convenient way.
        public override string ToString()
        {
            return self_.value.ToString();
        }
    }
}
