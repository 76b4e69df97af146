/*
 * Wraps a tokenizer's JSON response as a dynamic object. Entries under tokens become typed tokens
 * via TokenFactory, and every other top-level property becomes a dynamic member. On failure an
 * error message is built from the reported position, and Tokens throws it instead of returning the
 * list.
 */
using System.Collections.Generic;
using System.Dynamic;
using Newtonsoft.Json.Linq;

namespace Prinotec
{
    public class TokenizerResultHandler : DynamicObject
    {
        private readonly dynamic self_;
        private readonly Dictionary<string, object> dynamicMembers_;

        public TokenizerResultHandler(JToken response)
        {
            // Dynamic alias of this, so reads like self_.success go through TryGetMember and reach
            // the stored response fields.
            self_ = this;
            dynamicMembers_ = new Dictionary<string, object>();

            PartialTokens = new List<TokenBase>();

            foreach (var item in response)
            {
                var jProperty = (JProperty)item;
                if (jProperty.Name != "tokens")
                {
                    // Each non-tokens property must hold a primitive JSON value, and its raw value
                    // is what gets stored.
                    var value = jProperty.Value as JValue;
                    dynamicMembers_[jProperty.Name] = value.Value;
                }
                else
                {
                    foreach (var token in jProperty.Value)
                    {
                        PartialTokens.Add(TokenFactory.CreateToken(token));
                    }
                }
            }

            // The response must carry success, and on failure errorpos must hold an integer,
            // because the cast below unboxes it to long.
            if (self_.success) return;
            // Lowers the stored errorpos by one, so a server errorpos of 5 is stored and
            // reported as 4.
            dynamicMembers_["errorpos"] = (long) dynamicMembers_["errorpos"] - 1;
            dynamicMembers_["error"] =
                "Unrecognized token at position " + self_.errorpos;
        }

        public List<TokenBase> PartialTokens { get; }

        public List<TokenBase> Tokens
        {
            get
            {
                if (self_.success) return PartialTokens;
                throw new PlxScriptingError(self_.error);
            }
        }

        /// <summary>
        /// Real public properties win, but one whose value is null falls back to the dictionary, so
        /// a response field of the same name can fill it.
        /// </summary>
        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            var type = GetType();
            var property = type.GetProperty(binder.Name);
            result = property?.GetValue(this);
            return result != null || dynamicMembers_.TryGetValue(binder.Name, out result);
        }
    }
}
