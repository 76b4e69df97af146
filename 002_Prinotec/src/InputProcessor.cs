using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace Prinotec
{
    /// <summary>
    /// Turns a method call on a proxy into a command line of the server:
    /// <c>method arg ...</c> for the global object, <c>{guid}.method arg ...</c> for any other
    /// object. Numbers are written in the invariant culture, text in double quotes (a " or \
    /// inside it after a \), proxies by
    /// guid, points (X, Y and maybe Z) as <c>(x y z)</c>, lists item by item and null as the zero
    /// guid.
    /// </summary>
    internal class InputProcessor
    {
        private const string NULL_GUID = "{00000000-0000-0000-0000-000000000000}";

        internal InputProcessor()
        { }

        internal string CreateMethodCallCmd(PlxProxyObject_Abstract caller, string method, object[] args)
        {
            var target = caller is PlxProxyGlobal ? "" : caller.Guid + ".";
            return target + method + string.Concat((args ?? new object[0]).Select(arg => " " + ArgToText_(arg)));
        }

        private static string ArgToText_(object arg)
        {
            switch (arg)
            {
                case null: return NULL_GUID;
                case string text: return "\"" + text.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
                case bool flag: return flag ? "True" : "False";
                case double number: return number.ToString("R", CultureInfo.InvariantCulture);
                case float number: return number.ToString("R", CultureInfo.InvariantCulture);
                case PlxProxyObject_Abstract proxy: return proxy.Guid;
                case Enum value: return "\"" + value.ToString() + "\"";
                case IConvertible number when !(arg is char): return number.ToString(CultureInfo.InvariantCulture);
            }
            var x = Coordinate_(arg, "X");
            var y = Coordinate_(arg, "Y");
            if (x != null && y != null)
            {
                var z = Coordinate_(arg, "Z");
                return "(" + ArgToText_(x) + " " + ArgToText_(y) + (z == null ? "" : " " + ArgToText_(z)) + ")";
            }
            if (arg is IEnumerable items)
                return string.Join(" ", items.Cast<object>().Select(ArgToText_));
            return "\"" + arg + "\"";
        }

        /// <summary>
        /// The public field or property of that name, or null if there is none.
        /// </summary>
        private static object Coordinate_(object arg, string name)
        {
            var type = arg.GetType();
            var field = type.GetField(name, BindingFlags.Public | BindingFlags.Instance);
            if (field != null)
                return field.GetValue(arg);
            var property = type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
            return property != null && property.GetIndexParameters().Length == 0 ? property.GetValue(arg) : null;
        }
    }
}
