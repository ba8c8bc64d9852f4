using System;
using System.Xml;
using Web20Tools.Constants;
using Web20Tools.Feed.Crawler;

namespace Web20Tools.Feed.Atom
{
    /// <summary>The Atom versions that the library reads and writes.</summary>
    public enum AtomVersion
    {
        Atom03,
        AtomDraft0201,
        Atom10
    }

    /// <summary>
    /// An Atom feed of either version: AtomFeed03 or AtomFeed10.
    /// </summary>
    [Serializable]
    public abstract class AtomFeed
    {
        private string xmlLang = DefaultValues.Language;

        public AtomVersion Version { get; protected set; }

        public string XmlLang
        {
            get { return xmlLang; }
            set { xmlLang = value ?? DefaultValues.Language; }
        }

        /// <summary>Reads the feed at an http address or in a file.</summary>
        public static AtomFeed Load(string address)
        {
            return Load(address, null, null);
        }

        /// <summary>
        /// Reads the feed at an address behind HTTP basic authentication. A feed that can't be
        /// fetched or read raises AtomReaderException with the cause's message.
        /// </summary>
        public static AtomFeed Load(string address, string userName, string password)
        {
            try
            {
                XmlElement root = AtomXml.Parse(WebReader.Read(address, userName, password));
                Uri baseUri;
                Uri.TryCreate(address, UriKind.Absolute, out baseUri);
                if (root.LocalName == "feed" && root.NamespaceURI == AtomNamespaces.Atom10)
                    return AtomFeed10.Read(root, baseUri);
                if (root.LocalName == "feed" && root.NamespaceURI == AtomNamespaces.Atom03)
                    return AtomFeed03.Read(root, baseUri);
            }
            catch (Exception ex)
            {
                throw new AtomReaderException(ex.Message, ex);
            }
            throw new AtomReaderException("The document at " + address + " is not an Atom feed.", null);
        }

        /// <summary>The feeds that the page at the address announces.</summary>
        public static FeedInfoCollection Discover(Uri uri)
        {
            return FeedDiscovery.Discover(uri, false, false);
        }

        /// <summary>
        /// The feeds that the page announces and, with followAnchors, those its anchors lead
        /// to; restricted keeps only the feeds on the page's own host.
        /// </summary>
        public static FeedInfoCollection Discover(Uri uri, bool followAnchors, bool restricted)
        {
            return FeedDiscovery.Discover(uri, followAnchors, restricted);
        }
    }
}
