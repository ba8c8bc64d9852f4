namespace Web20Tools.Constants
{
    /// <summary>
    /// The namespace addresses that tell the Atom versions apart.
    /// </summary>
    public static class AtomNamespaces
    {
        /// <summary>Atom 0.3 (and its 0.2.01 draft).</summary>
        public const string Atom03 = "http://purl.org/atom/ns#";

        /// <summary>Atom 1.0.</summary>
        public const string Atom10 = "http://www.w3.org/2005/Atom";
    }
}
