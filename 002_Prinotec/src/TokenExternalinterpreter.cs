using Newtonsoft.Json.Linq;

namespace Prinotec
{
    // We override token types for additional functionality if necessary.

    internal class TokenExternalinterpreter : TokenBase
    {
        /// <summary>
        /// Only the token type differs. All member lookup comes from TokenBase.
        /// </summary>
        public TokenExternalinterpreter(JToken rawData) : base(rawData) { }
    }
}
