/*
 * Finds the feeds that one web page offers by fetching the page and scanning its markup with
 * regular expressions rather than an HTML parser. The page is decoded as UTF-8 and each link or
 * anchor tag is taken in order. Relative hrefs are resolved against the page address. When
 * restricted, addresses on other hosts are dropped, and an address already found is skipped. Link
 * tags count when their rel is alternate and their type is Atom or RSS. Anchors, when
 * followAnchors is set, are fetched one by one and parsed as XML, and the root element decides
 * whether they lead to a feed.
 */
using System;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace Web20Tools.Feed.Crawler
{
    /// <summary>
    /// Finds the feeds of a page. Discovery is not spidering: only the page at the address is
    /// scanned, for the feeds its head announces and, when asked, the feeds its anchors lead to.
    /// </summary>
    internal static class FeedDiscovery
    {
        /// <summary>
        /// The two alternatives share the group names tag and attributes. A link tag ends at its
        /// first '&gt;', while an anchor also captures its inner text lazily up to the first
        /// "&lt;/a&gt;". Singleline lets that text span newlines.
        /// </summary>
        private static readonly Regex Tag = new Regex(@"<(?<tag>link)\b(?<attributes>[^>]*)>|<(?<tag>a)\b(?<attributes>[^>]*)>(?<text>.*?)</a>",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);
        /// <summary>
        /// The value may be double-quoted, single-quoted or bare, and only one of groups 2 to 4
        /// matches. Value joins all three, so the empty ones add nothing.
        /// </summary>
        private static readonly Regex Attribute = new Regex(@"([\w-]+)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))");

        internal static FeedInfoCollection Discover(Uri uri, bool followAnchors, bool restricted)
        {
            string page = Encoding.UTF8.GetString(WebReader.Read(uri.AbsoluteUri, null, null));
            FeedInfoCollection feeds = new FeedInfoCollection();
            foreach (Match tag in Tag.Matches(page))
            {
                string rel = Value(tag, "rel"), type = Value(tag, "type"), href = Value(tag, "href");
                if (href == null)
                    continue;
                Uri feedUrl = new Uri(uri, href);
                if ((restricted && feedUrl.Host != uri.Host) || Contains(feeds, feedUrl))
                    continue;
                if (tag.Groups["tag"].Value.ToLowerInvariant() == "link")
                {
                    // The whole rel must equal "alternate", ignoring case, so a rel of "alternate
                    // home" is skipped. A link without a type is skipped too.
                    if (rel == null || rel.ToLowerInvariant() != "alternate" || type == null)
                        continue;
                    type = type.ToLowerInvariant();
                    if (type == "application/atom+xml")
                        feeds.Add(new FeedInfo(feedUrl, FeedType.Atom, Value(tag, "title"), type));
                    else if (type == "application/rss+xml")
                        feeds.Add(new FeedInfo(feedUrl, FeedType.Rss, Value(tag, "title"), type));
                }
                else if (followAnchors)
                {
                    // Inner tags are stripped, entities decoded and spaces trimmed, so "<b>News
                    // &amp; Views</b>" becomes the title "News & Views". Each followed anchor
                    // costs one request, made before the loop moves on.
                    FeedInfo linked = Linked(feedUrl, WebUtility.HtmlDecode(Regex.Replace(tag.Groups["text"].Value, "<[^>]*>", "")).Trim());
                    if (linked != null)
                        feeds.Add(linked);
                }
            }
            return feeds;
        }

        private static string Value(Match tag, string name)
        {
            foreach (Match attribute in Attribute.Matches(tag.Groups["attributes"].Value))
            {
                // Attribute names match ignoring case, and the first matching attribute wins.
                if (String.Equals(attribute.Groups[1].Value, name, StringComparison.OrdinalIgnoreCase))
                    return WebUtility.HtmlDecode(attribute.Groups[2].Value + attribute.Groups[3].Value + attribute.Groups[4].Value);
            }
            return null;
        }

        private static bool Contains(FeedInfoCollection feeds, Uri feedUrl)
        {
            foreach (FeedInfo feed in feeds)
            {
                if (feed.FeedUrl == feedUrl)
                    return true;
            }
            return false;
        }

        /// <summary>The feed an anchor leads to, or null when what it leads to is no feed.</summary>
        private static FeedInfo Linked(Uri feedUrl, string title)
        {
            XmlDocument document = new XmlDocument();
            // With no resolver, external DTDs and entities are not fetched while the linked
            // document loads.
            document.XmlResolver = null;
            try
            {
                document.Load(new System.IO.MemoryStream(WebReader.Read(feedUrl.AbsoluteUri, null, null)));
            }
            catch (Exception)
            {
                // An anchor that can't be fetched or isn't XML leads to no feed.
                return null;
            }
            // Only the root's local name is checked, not its namespace. "RDF" covers RSS 1.0
            // documents.
            switch (document.DocumentElement.LocalName)
            {
                case "feed": return new FeedInfo(feedUrl, FeedType.Atom, title, "application/atom+xml");
                case "rss":
                case "RDF": return new FeedInfo(feedUrl, FeedType.Rss, title, "application/rss+xml");
                default: return null;
            }
        }
    }
}
