using System;
using System.Linq;

namespace Prinotec
{
    /// <summary>
    /// Error Object for any error from the server.
    /// </summary>
    internal class PlxScriptingError : Exception
    {
        /// <summary>
        /// Error object for messages from server.
        /// </summary>
        internal PlxScriptingError(string msg = "") : base(msg) { }
    }

    /// <summary>
    /// Error Object for any encryption error.
    /// </summary>
    internal class EncryptionError : Exception
    {
        /// <summary>
        /// Only the message is kept; there is no inner exception.
        /// </summary>
        public EncryptionError(string msg) : base(msg) { }
    }

    /// <summary>
    /// Local error from the API
    /// </summary>
    internal class PlxScriptingLocalError : Exception
    {
        /// <summary>
        /// Error object for messages from local API code.
        /// </summary>
        public PlxScriptingLocalError() { }
    }

    /// <summary>
    /// Error Object for any error regarding precondition.
    /// </summary>
    internal class PlxScriptingPreconditionError : Exception
    {
        /// <summary>
        /// Error object for messages from local API code.
        /// </summary>
        internal PlxScriptingPreconditionError(string msg) : base(msg) { }
    }

    /// <summary>
    /// Error from the tokenizer
    /// </summary>
    internal class PlxScriptingTokenizerError : Exception
    {
        /// <summary>
        /// Error object for messages from the tokenizer.
        /// </summary>
        public PlxScriptingTokenizerError() { }
    }
}
