/*
 * Holds Atom 0.3 feeds and their entries in memory and moves them between XML and Atom 1.0
 * objects. Read walks the direct children of a parsed element in the Atom 0.3 namespace, hands
 * each one to an AtomXml reader chosen by its local name, and keeps children of other namespaces
 * as AdditionalElements. Save and Write send the same constructs back through one XmlWriter, with
 * the entries nested inside the feed element. Convert maps every value that Atom 1.0 has a place
 * for, entry by entry. The public Load goes through AtomFeed.Load, which picks the reader from the
 * root's namespace, so Read is reached only for a 0.3 root.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml;
using Web20Tools.Constants;

namespace Web20Tools.Feed.Atom
{
    /// <summary>An Atom 0.3 feed (or one of the 0.2.01 draft).</summary>
    [Serializable]
    public class AtomFeed03 : AtomFeed
    {
        /// <summary>
        /// Starts at DefaultValues.FeedUri, and the Id setter turns null back into it; WriteUri
        /// leaves out the id element while it holds that value.
        /// </summary>
        private FeedUri id = DefaultValues.FeedUri;

        /// <summary>
        /// Every collection is created here so Read and callers can Add without null checks. Title
        /// starts as an empty construct named "title", so Save writes a title element unless Title
        /// is set to null. The other single constructs start null and are skipped on output.
        /// </summary>
        public AtomFeed03()
        {
            // Read may change this to AtomDraft0201 from the version attribute; Save turns it back
            // into that attribute.
            Version = AtomVersion.Atom03;
            Title = new AtomContentConstruct("title", "");
            Links = new Collection<AtomLink>();
            Contributors = new Collection<AtomPersonConstruct>();
            Entries = new Collection<AtomEntry03>();
            AdditionalElements = new Collection<ScopedElement>();
        }

        public AtomContentConstruct Title { get; set; }
        public Collection<AtomLink> Links { get; private set; }
        public AtomPersonConstruct Author { get; set; }
        public Collection<AtomPersonConstruct> Contributors { get; private set; }
        public AtomContentConstruct Tagline { get; set; }
        public AtomContentConstruct Copyright { get; set; }
        public AtomContentConstruct Info { get; set; }
        public AtomDateConstruct Modified { get; set; }
        public Collection<AtomEntry03> Entries { get; private set; }
        public Collection<ScopedElement> AdditionalElements { get; private set; }

        public FeedUri Id
        {
            get { return id; }
            set { id = value ?? DefaultValues.FeedUri; }
        }

        /// <summary>Reads an Atom 0.3 feed; AtomReaderException when it is another version.</summary>
        public static new AtomFeed03 Load(string address)
        {
            // AtomFeed.Load returns an AtomFeed10 for a 1.0 root, so the as cast yields null there
            // and this method raises its own AtomReaderException. Reading failures arrive already
            // wrapped by AtomFeed.Load.
            AtomFeed03 feed = AtomFeed.Load(address) as AtomFeed03;
            if (feed == null)
                throw new AtomReaderException("The feed at " + address + " is not an Atom 0.3 feed.", null);
            return feed;
        }

        /// <summary>
        /// The caller has already checked the root's name and namespace. Single-valued elements
        /// such as title or author keep the last occurrence when repeated, while links,
        /// contributors and entries accumulate in document order. Children of the 0.3 namespace
        /// with other names match no case and are dropped.
        /// </summary>
        internal static AtomFeed03 Read(XmlElement root, Uri baseUri)
        {
            AtomFeed03 feed = new AtomFeed03();
            string version = AtomXml.Attribute(root, "version");
            // This is an ordinal prefix test: a version of "0.2", or one starting with it, marks
            // the draft. "0.3" or a missing attribute leaves the Atom03 set by the constructor.
            if (version != null && version.StartsWith("0.2", StringComparison.Ordinal))
                feed.Version = AtomVersion.AtomDraft0201;
            // A missing xml:lang yields null here, which the XmlLang setter turns into
            // DefaultValues.Language. Save then omits the attribute, so a feed read without one is
            // written without one.
            feed.XmlLang = AtomXml.Attribute(root, "xml:lang");
            foreach (XmlElement element in AtomXml.Children(root, AtomNamespaces.Atom03))
            {
                switch (element.LocalName)
                {
                    case "title": feed.Title = AtomXml.ReadContent(element); break;
                    case "tagline": feed.Tagline = AtomXml.ReadContent(element); break;
                    case "copyright": feed.Copyright = AtomXml.ReadContent(element); break;
                    case "info": feed.Info = AtomXml.ReadContent(element); break;
                    case "link": feed.Links.Add(AtomXml.ReadLink(element, baseUri)); break;
                    // Atom 0.3 names a person's address "url", and AtomXml.ReadPerson reads the
                    // child of that name into the person's Url.
                    case "author": feed.Author = AtomXml.ReadPerson(element, "url", baseUri); break;
                    case "contributor": feed.Contributors.Add(AtomXml.ReadPerson(element, "url", baseUri)); break;
                    // A relative id is resolved against the address the feed was loaded from, when
                    // that address parsed as an absolute URI.
                    case "id": feed.Id = AtomXml.Uri(element.InnerText, baseUri); break;
                    case "modified": feed.Modified = AtomXml.ReadDate(element); break;
                    case "entry": feed.Entries.Add(AtomEntry03.Read(element, baseUri)); break;
                }
            }
            // Extension elements are kept only as prefix, namespace, local name and inner text, so
            // any markup inside them is flattened.
            foreach (ScopedElement element in AtomXml.Scoped(root, AtomNamespaces.Atom03))
                feed.AdditionalElements.Add(element);
            return feed;
        }

        /// <summary>Writes the feed as Atom 0.3 XML.</summary>
        public void Save(Stream stream)
        {
            // AtomXml.Writer leaves CloseOutput at its default, so disposing the writer here
            // flushes it but leaves the caller's stream open.
            using (XmlWriter writer = AtomXml.Writer(stream))
            {
                writer.WriteStartElement("feed", AtomNamespaces.Atom03);
                // The draft is written as "0.2", so a read version such as "0.2.01" comes back as
                // "0.2".
                writer.WriteAttributeString("version", Version == AtomVersion.AtomDraft0201 ? "0.2" : "0.3");
                if (XmlLang != DefaultValues.Language)
                    writer.WriteAttributeString("xml", "lang", null, XmlLang);
                // Child elements are written without a namespace, so they fall into the Atom 0.3
                // default namespace declared by the feed element. Constructs that are null are
                // skipped by the AtomXml writers.
                AtomEntry03.WriteContent(writer, "title", Title);
                foreach (AtomLink link in Links)
                    AtomXml.WriteLink(writer, link);
                AtomXml.WritePerson(writer, "author", Author, "url");
                foreach (AtomPersonConstruct contributor in Contributors)
                    AtomXml.WritePerson(writer, "contributor", contributor, "url");
                AtomEntry03.WriteContent(writer, "tagline", Tagline);
                AtomXml.WriteUri(writer, "id", Id);
                AtomEntry03.WriteContent(writer, "copyright", Copyright);
                AtomEntry03.WriteContent(writer, "info", Info);
                AtomXml.WriteDate(writer, "modified", Modified);
                AtomXml.WriteScoped(writer, AdditionalElements);
                // Entries come after all feed-level elements and after the extension elements.
                foreach (AtomEntry03 entry in Entries)
                    entry.Write(writer);
                writer.WriteEndElement();
            }
        }

        /// <summary>The same feed as Atom 1.0: every value that has a place there.</summary>
        public AtomFeed10 Convert(AtomVersion version)
        {
            // Only Atom10 is accepted, matching the AtomFeed10 return type.
            if (version != AtomVersion.Atom10)
                throw new ArgumentException("An Atom 0.3 feed converts to Atom 1.0 only.", "version");
            AtomFeed10 feed = new AtomFeed10();
            feed.XmlLang = XmlLang;
            feed.Title = AtomXml.To10(Title);
            feed.Subtitle = AtomXml.To10(Tagline);
            feed.Rights = AtomXml.To10(Copyright);
            feed.Id = Id;
            feed.Updated = AtomXml.Copy(Modified, "updated");
            foreach (AtomLink link in Links)
                feed.Links.Add(AtomXml.Copy(link));
            // The single 0.3 author, when present, becomes the only item of the 1.0 Authors
            // collection.
            if (Author != null)
                feed.Authors.Add(AtomXml.Copy(Author));
            foreach (AtomPersonConstruct contributor in Contributors)
                feed.Contributors.Add(AtomXml.Copy(contributor));
            // The same ScopedElement objects are added to the new feed, so both feeds then refer
            // to them.
            foreach (ScopedElement element in AdditionalElements)
                feed.AdditionalElements.Add(element);
            foreach (AtomEntry03 entry in Entries)
                feed.Entries.Add(entry.Convert());
            return feed;
        }
    }

    /// <summary>An entry of an Atom 0.3 feed.</summary>
    [Serializable]
    public class AtomEntry03
    {
        /// <summary>
        /// Uses the same default and null handling as the feed's id.
        /// </summary>
        private FeedUri id = DefaultValues.FeedUri;

        /// <summary>
        /// Contents is a collection because a 0.3 entry can carry several content elements; only
        /// the first survives Convert.
        /// </summary>
        public AtomEntry03()
        {
            Title = new AtomContentConstruct("title", "");
            Links = new Collection<AtomLink>();
            Contributors = new Collection<AtomPersonConstruct>();
            Contents = new Collection<AtomContent>();
            AdditionalElements = new Collection<ScopedElement>();
        }

        public AtomContentConstruct Title { get; set; }
        public Collection<AtomLink> Links { get; private set; }
        public AtomPersonConstruct Author { get; set; }
        public Collection<AtomPersonConstruct> Contributors { get; private set; }
        public AtomDateConstruct Modified { get; set; }
        public AtomDateConstruct Issued { get; set; }
        public AtomDateConstruct Created { get; set; }
        public AtomContentConstruct Summary { get; set; }
        public Collection<AtomContent> Contents { get; private set; }
        public Collection<ScopedElement> AdditionalElements { get; private set; }

        public FeedUri Id
        {
            get { return id; }
            set { id = value ?? DefaultValues.FeedUri; }
        }

        /// <summary>
        /// Works like AtomFeed03.Read: repeated single-valued elements keep the last occurrence,
        /// while links, contributors and contents accumulate.
        /// </summary>
        internal static AtomEntry03 Read(XmlElement root, Uri baseUri)
        {
            AtomEntry03 entry = new AtomEntry03();
            foreach (XmlElement element in AtomXml.Children(root, AtomNamespaces.Atom03))
            {
                switch (element.LocalName)
                {
                    case "title": entry.Title = AtomXml.ReadContent(element); break;
                    case "link": entry.Links.Add(AtomXml.ReadLink(element, baseUri)); break;
                    case "author": entry.Author = AtomXml.ReadPerson(element, "url", baseUri); break;
                    case "contributor": entry.Contributors.Add(AtomXml.ReadPerson(element, "url", baseUri)); break;
                    case "id": entry.Id = AtomXml.Uri(element.InnerText, baseUri); break;
                    case "modified": entry.Modified = AtomXml.ReadDate(element); break;
                    case "issued": entry.Issued = AtomXml.ReadDate(element); break;
                    case "created": entry.Created = AtomXml.ReadDate(element); break;
                    case "summary": entry.Summary = AtomXml.ReadContent(element); break;
                    // Passing a new AtomContent makes the generic reader return that subclass,
                    // which the Contents collection needs.
                    case "content": entry.Contents.Add(AtomXml.ReadContent(element, new AtomContent())); break;
                }
            }
            foreach (ScopedElement element in AtomXml.Scoped(root, AtomNamespaces.Atom03))
                entry.AdditionalElements.Add(element);
            return entry;
        }

        /// <summary>Markup (mode xml with an XML media type) is written as it stands.</summary>
        internal static void WriteContent(XmlWriter writer, string name, AtomContentConstruct construct)
        {
            // For example, mode xml with type "application/xhtml+xml" is written raw, while mode
            // xml with "text/plain", or mode escaped with any type, is written as escaped text. A
            // null construct gives raw false and is then skipped by AtomXml.WriteContent. The
            // final true asks for the mode attribute, which only 0.3 has.
            bool raw = construct != null && construct.Mode == ContentMode.Xml && construct.Type.Contains("xml");
            AtomXml.WriteContent(writer, name, construct, raw, true);
        }

        internal void Write(XmlWriter writer)
        {
            // No namespace argument is given, so the element takes the default namespace that the
            // feed element declared.
            writer.WriteStartElement("entry");
            WriteContent(writer, "title", Title);
            foreach (AtomLink link in Links)
                AtomXml.WriteLink(writer, link);
            AtomXml.WritePerson(writer, "author", Author, "url");
            foreach (AtomPersonConstruct contributor in Contributors)
                AtomXml.WritePerson(writer, "contributor", contributor, "url");
            AtomXml.WriteUri(writer, "id", Id);
            AtomXml.WriteDate(writer, "modified", Modified);
            AtomXml.WriteDate(writer, "issued", Issued);
            AtomXml.WriteDate(writer, "created", Created);
            WriteContent(writer, "summary", Summary);
            // Every content element is written back, in collection order.
            foreach (AtomContent content in Contents)
                WriteContent(writer, "content", content);
            AtomXml.WriteScoped(writer, AdditionalElements);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Modified becomes updated and Issued becomes published. Created has no place in the 1.0
        /// entry and is dropped.
        /// </summary>
        internal AtomEntry10 Convert()
        {
            AtomEntry10 entry = new AtomEntry10();
            entry.Title = AtomXml.To10(Title);
            entry.Id = Id;
            entry.Updated = AtomXml.Copy(Modified, "updated");
            entry.Published = AtomXml.Copy(Issued, "published");
            entry.Summary = AtomXml.To10(Summary);
            // With no content, the 1.0 entry keeps its empty default Content, which
            // AtomEntry10.Write then skips.
            if (Contents.Count > 0)
                entry.Content = (AtomContent)AtomXml.To10(Contents[0]);
            foreach (AtomLink link in Links)
                entry.Links.Add(AtomXml.Copy(link));
            if (Author != null)
                entry.Authors.Add(AtomXml.Copy(Author));
            foreach (AtomPersonConstruct contributor in Contributors)
                entry.Contributors.Add(AtomXml.Copy(contributor));
            foreach (ScopedElement element in AdditionalElements)
                entry.AdditionalElements.Add(element);
            return entry;
        }
    }
}
