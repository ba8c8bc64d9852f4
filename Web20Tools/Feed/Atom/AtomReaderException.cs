using System;

namespace Web20Tools.Feed.Atom
{
    /// <summary>
    /// A feed could not be fetched or read; the message is the cause's.
    /// </summary>
    [Serializable]
    public class AtomReaderException : Exception
    {
        public AtomReaderException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
