using System.Collections.Generic;

namespace Prinotec
{
    internal static class PlxConst
    {
        /// <summary>
        /// The lines of a server bug report (by their label) that are kept in a ScriptingError.
        /// </summary>
        internal static readonly IEnumerable<string> MAD_EXCEPTION_ITEMS_TO_KEEP = new[] { "exception class", "exception message", "Original call stack" };
    }
}
