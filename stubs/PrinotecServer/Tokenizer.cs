// Stand-in for the PRINOTEC scripting server: the command-line tokenizer (positions are 1-based).
using System.Globalization;
using System.Text.RegularExpressions;
using Newtonsoft.Json.Linq;

namespace PrinotecServer
{
    internal static class Tokenizer
    {
        private static readonly Regex NUMBER = new Regex(@"\G(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?");
        private static readonly Regex NAME = new Regex(@"\G[A-Za-z_][A-Za-z0-9_]*");
        // Text in double quotes; a backslash takes the character after it as it is (\" and \\).
        private static readonly Regex TEXT = new Regex(@"\G""((?:[^""\\]|\\.)*)""");

        /// <summary>
        /// {"success", "errorpos", "tokens": [{"type", "position", "length", "value"}]}; an unknown
        /// character stops the run with success false and errorpos at that character.
        /// </summary>
        internal static JObject Tokenize(string cmd)
        {
            var tokens = new JArray();
            int i = 0;
            while (i < cmd.Length)
            {
                char c = cmd[i];
                int start = i;
                string type;
                JToken value;
                Match m;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '#')
                {
                    type = "comment"; value = cmd.Substring(i); i = cmd.Length;
                }
                else if (c == '"' && (m = TEXT.Match(cmd, i)).Success)
                {
                    type = "text"; value = Regex.Replace(m.Groups[1].Value, @"\\(.)", "$1"); i += m.Length;
                }
                else if (c == '{' && cmd.IndexOf('}', i) > 0)
                {
                    int end = cmd.IndexOf('}', i);
                    type = "identifier"; value = cmd.Substring(i, end - i + 1); i = end + 1;
                }
                else if ((m = NUMBER.Match(cmd, i)).Success)
                {
                    bool isFloat = m.Value.Contains(".") || m.Groups[2].Success;
                    type = isFloat ? "float" : "integer";
                    value = isFloat ? new JValue(double.Parse(m.Value, CultureInfo.InvariantCulture)) : new JValue(long.Parse(m.Value));
                    i += m.Length;
                }
                else if ((m = NAME.Match(cmd, i)).Success)
                {
                    type = "identifier"; value = m.Value; i += m.Length;
                }
                else if (c == '.' && (m = NAME.Match(cmd, i + 1)).Success)
                {
                    type = "member"; value = m.Value; i += m.Length + 1;
                }
                else
                {
                    type = "()[]".IndexOf(c) >= 0 ? "bracket" : c == ',' ? "comma" : c == '=' ? "assign" : c == '-' ? "minus" : c == '+' ? "plus"
                        : c == '*' ? "multiplier" : c == '/' ? "divider" : "<>!&|^%".IndexOf(c) >= 0 ? "operand" : null;
                    if (type == null)
                        return new JObject { ["success"] = false, ["errorpos"] = i + 1, ["tokens"] = tokens };
                    value = c.ToString(); i++;
                }
                tokens.Add(new JObject { ["type"] = type, ["position"] = start + 1, ["length"] = i - start, ["value"] = value });
            }
            return new JObject { ["success"] = true, ["errorpos"] = 0, ["tokens"] = tokens };
        }
    }
}
