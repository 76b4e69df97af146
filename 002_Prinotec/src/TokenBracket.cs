using Newtonsoft.Json.Linq;

namespace Prinotec
{
    // We override token types for additional functionality if necessary.

    internal class TokenBracket : TokenBase
    {
        /// <summary>
        /// Only the token type differs. All member lookup comes from TokenBase.
        /// </summary>
        public TokenBracket(JToken rawData) : base(rawData) { }
    }
}
