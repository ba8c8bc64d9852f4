using System;

namespace Web20Tools.Feed
{
    /// <summary>
    /// An absolute address in a feed (an id, a link, a person's address, a category scheme).
    /// </summary>
    [Serializable]
    public class FeedUri : Uri
    {
        public FeedUri(string uriString) : base(uriString, UriKind.Absolute)
        {
        }
    }
}
