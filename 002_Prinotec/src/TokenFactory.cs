/*
 * Turns one JSON token object into a typed token by picking a class from its type field and
 * constructing it with that JSON.
 */
using System;
using Newtonsoft.Json.Linq;

namespace Prinotec
{
    internal static class TokenFactory
    {
        static string FirstLetterToUpperCaseOrConvertNullToEmptyString_(string s)
        {
            if (string.IsNullOrEmpty(s))
                return string.Empty;
            var chars = s.ToCharArray();
            chars[0] = char.ToUpper(chars[0]);
            return new string(chars);
        }
 
        public static TokenBase CreateToken(JToken tokenData)
        {
            var tokenType = tokenData["type"].ToString();
            // A type of "number" resolves to Prinotec.TokenNumber; for an unknown name
            // Type.GetType returns null, so the construction call throws.
            var token = Activator.CreateInstance(Type.GetType("Prinotec.Token" + FirstLetterToUpperCaseOrConvertNullToEmptyString_(tokenType))
                , tokenData);
            return (TokenBase)token;
        }
    }
}
