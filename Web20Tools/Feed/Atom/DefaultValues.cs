using System;

namespace Web20Tools.Feed.Atom
{
    /// <summary>
    /// The values that an element or attribute has when the feed does not give it. Unset
    /// addresses hold the FeedUri instance itself.
    /// </summary>
    public static class DefaultValues
    {
        public static readonly FeedUri FeedUri = new FeedUri("about:blank");
        public const string Language = "";
        public const string MediaType = "";
        public const string Relationship = "alternate";
        public const ContentMode Mode = ContentMode.Xml;
        public static readonly TimeSpan UtcOffset = TimeSpan.Zero;
    }
}
