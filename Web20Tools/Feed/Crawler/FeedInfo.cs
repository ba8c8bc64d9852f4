using System;
using System.Collections.ObjectModel;

namespace Web20Tools.Feed.Crawler
{
    /// <summary>The kinds of feed that discovery tells apart.</summary>
    public enum FeedType
    {
        Atom,
        Rss
    }

    /// <summary>A feed that a page announces or links to.</summary>
    public class FeedInfo
    {
        internal FeedInfo(Uri feedUrl, FeedType feedType, string feedTitle, string feedContentType)
        {
            FeedUrl = feedUrl;
            FeedType = feedType;
            FeedTitle = feedTitle;
            FeedContentType = feedContentType;
        }

        public Uri FeedUrl { get; private set; }

        public FeedType FeedType { get; private set; }

        public string FeedTitle { get; private set; }

        public string FeedContentType { get; private set; }
    }

    /// <summary>The feeds that discovery found, in the order the page gives them.</summary>
    public class FeedInfoCollection : Collection<FeedInfo>
    {
    }
}
