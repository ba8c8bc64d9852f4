/*
 * Holds Atom 1.0 feeds and entries, including categories and entry sources, and moves them between
 * XML and Atom 0.3 objects. Read chooses a handler by the local name of each direct child in the
 * Atom 1.0 namespace. It uses the shared AtomXml readers, with "uri" as a person's address name,
 * plus ReadCategory and ReadSource here; children of other namespaces become AdditionalElements.
 * Save writes the feed-level elements and then each entry's Write through one XmlWriter, and the
 * entry writer reuses this class's WriteContent and WriteCategory. Convert maps onto AtomFeed03
 * and AtomEntry03, folding several authors into 0.3's single author plus its contributors.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml;
using Web20Tools.Constants;

namespace Web20Tools.Feed.Atom
{
    /// <summary>An Atom 1.0 feed.</summary>
    [Serializable]
    public class AtomFeed10 : AtomFeed
    {
        /// <summary>
        /// Stays at DefaultValues.FeedUri until set; the setter turns null back into it, and
        /// WriteUri then omits the id element.
        /// </summary>
        private FeedUri id = DefaultValues.FeedUri;

        /// <summary>
        /// Authors is a collection because 1.0 allows many authors, unlike the single 0.3 Author.
        /// All collections exist from the start so Read can add to them. Title starts as an empty
        /// "title" construct, while Subtitle, Rights, Icon, Logo and Updated start null and are
        /// skipped on output.
        /// </summary>
        public AtomFeed10()
        {
            Version = AtomVersion.Atom10;
            Title = new AtomContentConstruct("title", "");
            Links = new Collection<AtomLink>();
            Authors = new Collection<AtomPersonConstruct>();
            Contributors = new Collection<AtomPersonConstruct>();
            Categories = new Collection<AtomCategoryConstruct>();
            Entries = new Collection<AtomEntry10>();
            AdditionalElements = new Collection<ScopedElement>();
        }

        public AtomContentConstruct Title { get; set; }
        public AtomContentConstruct Subtitle { get; set; }
        public AtomContentConstruct Rights { get; set; }
        public AtomContentConstruct Icon { get; set; }
        public AtomContentConstruct Logo { get; set; }
        public AtomDateConstruct Updated { get; set; }
        public Collection<AtomLink> Links { get; private set; }
        public Collection<AtomPersonConstruct> Authors { get; private set; }
        public Collection<AtomPersonConstruct> Contributors { get; private set; }
        public Collection<AtomCategoryConstruct> Categories { get; private set; }
        public Collection<AtomEntry10> Entries { get; private set; }
        public Collection<ScopedElement> AdditionalElements { get; private set; }

        public FeedUri Id
        {
            get { return id; }
            set { id = value ?? DefaultValues.FeedUri; }
        }

        /// <summary>Reads an Atom 1.0 feed; AtomReaderException when it is another version.</summary>
        public static new AtomFeed10 Load(string address)
        {
            // An Atom 0.3 or draft root makes AtomFeed.Load return an AtomFeed03, so the cast
            // gives null and this method raises its own AtomReaderException.
            AtomFeed10 feed = AtomFeed.Load(address) as AtomFeed10;
            if (feed == null)
                throw new AtomReaderException("The feed at " + address + " is not an Atom 1.0 feed.", null);
            return feed;
        }

        /// <summary>
        /// Single-valued elements such as title, updated and id keep the last occurrence. Authors,
        /// contributors, links, categories and entries accumulate in document order. Elements of
        /// the 1.0 namespace with other names are dropped.
        /// </summary>
        internal static AtomFeed10 Read(XmlElement root, Uri baseUri)
        {
            AtomFeed10 feed = new AtomFeed10();
            // A missing attribute gives null, which XmlLang replaces with DefaultValues.Language.
            feed.XmlLang = AtomXml.Attribute(root, "xml:lang");
            foreach (XmlElement element in AtomXml.Children(root, AtomNamespaces.Atom10))
            {
                switch (element.LocalName)
                {
                    case "title": feed.Title = AtomXml.ReadContent(element); break;
                    case "subtitle": feed.Subtitle = AtomXml.ReadContent(element); break;
                    case "rights": feed.Rights = AtomXml.ReadContent(element); break;
                    // Icon and logo are read as content constructs, so their address text stays
                    // plain content rather than becoming a resolved FeedUri.
                    case "icon": feed.Icon = AtomXml.ReadContent(element); break;
                    case "logo": feed.Logo = AtomXml.ReadContent(element); break;
                    case "updated": feed.Updated = AtomXml.ReadDate(element); break;
                    case "id": feed.Id = AtomXml.Uri(element.InnerText, baseUri); break;
                    case "link": feed.Links.Add(AtomXml.ReadLink(element, baseUri)); break;
                    // "uri" is the 1.0 name of a person's address element, where 0.3 uses "url".
                    case "author": feed.Authors.Add(AtomXml.ReadPerson(element, "uri", baseUri)); break;
                    case "contributor": feed.Contributors.Add(AtomXml.ReadPerson(element, "uri", baseUri)); break;
                    case "category": feed.Categories.Add(ReadCategory(element, baseUri)); break;
                    case "entry": feed.Entries.Add(AtomEntry10.Read(element, baseUri)); break;
                }
            }
            foreach (ScopedElement element in AtomXml.Scoped(root, AtomNamespaces.Atom10))
                feed.AdditionalElements.Add(element);
            return feed;
        }

        /// <summary>
        /// Term and label are null when their attributes are absent. A scheme is resolved against
        /// the feed's address like other URIs; without the attribute, the category keeps whatever
        /// scheme AtomCategoryConstruct starts with.
        /// </summary>
        internal static AtomCategoryConstruct ReadCategory(XmlElement element, Uri baseUri)
        {
            AtomCategoryConstruct category = new AtomCategoryConstruct();
            category.Term = AtomXml.Attribute(element, "term");
            category.Label = AtomXml.Attribute(element, "label");
            if (element.HasAttribute("scheme"))
                category.Scheme = AtomXml.Uri(element.GetAttribute("scheme"), baseUri);
            return category;
        }

        /// <summary>
        /// Shared with AtomEntry10.Write. The term attribute is always written; scheme is left out
        /// while it equals DefaultValues.FeedUri, and label while it is empty.
        /// </summary>
        internal static void WriteCategory(XmlWriter writer, AtomCategoryConstruct category)
        {
            writer.WriteStartElement("category");
            writer.WriteAttributeString("term", category.Term);
            if (category.Scheme != DefaultValues.FeedUri)
                writer.WriteAttributeString("scheme", category.Scheme.AbsoluteUri);
            if (category.Label.Length != 0)
                writer.WriteAttributeString("label", category.Label);
            writer.WriteEndElement();
        }

        /// <summary>xhtml content is written as the markup it is.</summary>
        internal static void WriteContent(XmlWriter writer, string name, AtomContentConstruct construct)
        {
            // Only type "xhtml" is written as raw markup. Html and text content is escaped, so
            // "<p>" in an html construct goes out as "&lt;p&gt;". Passing false for the mode flag
            // keeps the 0.3 mode attribute out of 1.0 output, and a null construct is skipped by
            // AtomXml.WriteContent.
            AtomXml.WriteContent(writer, name, construct, construct != null && construct.Type == "xhtml", false);
        }

        /// <summary>Writes the feed as Atom 1.0 XML.</summary>
        public void Save(Stream stream)
        {
            using (XmlWriter writer = AtomXml.Writer(stream))
            {
                // Children written below without a namespace take this default namespace, so the
                // Atom 1.0 elements need no namespace argument.
                writer.WriteStartElement("feed", AtomNamespaces.Atom10);
                // Omitted when it equals DefaultValues.Language, which is also what Read puts in
                // place of a missing attribute.
                if (XmlLang != DefaultValues.Language)
                    writer.WriteAttributeString("xml", "lang", null, XmlLang);
                WriteContent(writer, "title", Title);
                WriteContent(writer, "subtitle", Subtitle);
                foreach (AtomLink link in Links)
                    AtomXml.WriteLink(writer, link);
                foreach (AtomPersonConstruct author in Authors)
                    AtomXml.WritePerson(writer, "author", author, "uri");
                foreach (AtomPersonConstruct contributor in Contributors)
                    AtomXml.WritePerson(writer, "contributor", contributor, "uri");
                // Categories follow the people and come before id, rights, updated, icon and logo.
                // Extension elements and then the entries come last.
                foreach (AtomCategoryConstruct category in Categories)
                    WriteCategory(writer, category);
                AtomXml.WriteUri(writer, "id", Id);
                WriteContent(writer, "rights", Rights);
                AtomXml.WriteDate(writer, "updated", Updated);
                WriteContent(writer, "icon", Icon);
                WriteContent(writer, "logo", Logo);
                AtomXml.WriteScoped(writer, AdditionalElements);
                foreach (AtomEntry10 entry in Entries)
                    entry.Write(writer);
                writer.WriteEndElement();
            }
        }

        /// <summary>The same feed as Atom 0.3: every value that has a place there.</summary>
        public AtomFeed03 Convert(AtomVersion version)
        {
            // Only Atom03 is accepted; the draft version can't be requested.
            if (version != AtomVersion.Atom03)
                throw new ArgumentException("An Atom 1.0 feed converts to Atom 0.3 only.", "version");
            AtomFeed03 feed = new AtomFeed03();
            feed.XmlLang = XmlLang;
            feed.Title = AtomXml.To03(Title);
            feed.Tagline = AtomXml.To03(Subtitle);
            feed.Copyright = AtomXml.To03(Rights);
            feed.Id = Id;
            // Copy renames the date construct. A null Updated stays null, and Save then writes no
            // modified element.
            feed.Modified = AtomXml.Copy(Updated, "modified");
            foreach (AtomLink link in Links)
                feed.Links.Add(AtomXml.Copy(link));
            // For example, authors A, B, C with contributor D give Author A and contributors B, C,
            // D in that order. With no authors the 0.3 Author is null and Save writes none. The
            // call appends to feed.Contributors, which is still empty on a new feed.
            feed.Author = AtomXml.People03(Authors, Contributors, feed.Contributors);
            foreach (ScopedElement element in AdditionalElements)
                feed.AdditionalElements.Add(element);
            foreach (AtomEntry10 entry in Entries)
                feed.Entries.Add(entry.Convert());
            return feed;
        }
    }

    /// <summary>An entry of an Atom 1.0 feed.</summary>
    [Serializable]
    public class AtomEntry10
    {
        /// <summary>
        /// Uses the same default and null handling as AtomFeed10's id.
        /// </summary>
        private FeedUri id = DefaultValues.FeedUri;
        /// <summary>
        /// Never null: an empty AtomContent means the entry has no content, and Write and Convert
        /// check the length of its text to tell.
        /// </summary>
        private AtomContent content = new AtomContent();

        public AtomEntry10()
        {
            Title = new AtomContentConstruct("title", "");
            Links = new Collection<AtomLink>();
            Authors = new Collection<AtomPersonConstruct>();
            Contributors = new Collection<AtomPersonConstruct>();
            Categories = new Collection<AtomCategoryConstruct>();
            // Each source element that Read meets adds one item here.
            Source = new Collection<AtomSourceConstruct>();
            AdditionalElements = new Collection<ScopedElement>();
        }

        public AtomContentConstruct Title { get; set; }
        public AtomContentConstruct Summary { get; set; }
        public AtomContentConstruct Rights { get; set; }
        public AtomDateConstruct Updated { get; set; }
        public AtomDateConstruct Published { get; set; }
        public Collection<AtomLink> Links { get; private set; }
        public Collection<AtomPersonConstruct> Authors { get; private set; }
        public Collection<AtomPersonConstruct> Contributors { get; private set; }
        public Collection<AtomCategoryConstruct> Categories { get; private set; }
        public Collection<AtomSourceConstruct> Source { get; private set; }
        public Collection<ScopedElement> AdditionalElements { get; private set; }

        public FeedUri Id
        {
            get { return id; }
            set { id = value ?? DefaultValues.FeedUri; }
        }

        /// <summary>The entry's content; empty when the entry has none.</summary>
        public AtomContent Content
        {
            get { return content; }
            // Null is replaced by a new empty AtomContent, so callers can read Content.Content
            // without a null check.
            set { content = value ?? new AtomContent(); }
        }

        /// <summary>
        /// Works like AtomFeed10.Read: content and other single-valued elements keep the last
        /// occurrence, while links, people, categories and sources accumulate.
        /// </summary>
        internal static AtomEntry10 Read(XmlElement root, Uri baseUri)
        {
            AtomEntry10 entry = new AtomEntry10();
            foreach (XmlElement element in AtomXml.Children(root, AtomNamespaces.Atom10))
            {
                switch (element.LocalName)
                {
                    case "title": entry.Title = AtomXml.ReadContent(element); break;
                    case "summary": entry.Summary = AtomXml.ReadContent(element); break;
                    case "rights": entry.Rights = AtomXml.ReadContent(element); break;
                    case "content": entry.Content = AtomXml.ReadContent(element, new AtomContent()); break;
                    case "updated": entry.Updated = AtomXml.ReadDate(element); break;
                    case "published": entry.Published = AtomXml.ReadDate(element); break;
                    case "id": entry.Id = AtomXml.Uri(element.InnerText, baseUri); break;
                    case "link": entry.Links.Add(AtomXml.ReadLink(element, baseUri)); break;
                    case "author": entry.Authors.Add(AtomXml.ReadPerson(element, "uri", baseUri)); break;
                    case "contributor": entry.Contributors.Add(AtomXml.ReadPerson(element, "uri", baseUri)); break;
                    // Categories use the feed-level reader, so their schemes resolve against the
                    // same base address.
                    case "category": entry.Categories.Add(AtomFeed10.ReadCategory(element, baseUri)); break;
                    case "source": entry.Source.Add(ReadSource(element, baseUri)); break;
                }
            }
            foreach (ScopedElement element in AtomXml.Scoped(root, AtomNamespaces.Atom10))
                entry.AdditionalElements.Add(element);
            return entry;
        }

        /// <summary>
        /// Only id, title, rights and updated are read; any other child of source, such as an
        /// author, is ignored. Title and rights keep plain inner text, so any markup or type
        /// attribute in them is lost.
        /// </summary>
        private static AtomSourceConstruct ReadSource(XmlElement root, Uri baseUri)
        {
            AtomSourceConstruct source = new AtomSourceConstruct();
            foreach (XmlElement element in AtomXml.Children(root, AtomNamespaces.Atom10))
            {
                switch (element.LocalName)
                {
                    case "id": source.Id = AtomXml.Uri(element.InnerText, baseUri); break;
                    case "title": source.Title = element.InnerText; break;
                    case "rights": source.Rights = element.InnerText; break;
                    case "updated": source.Updated = AtomXml.ReadDate(element); break;
                }
            }
            return source;
        }

        internal void Write(XmlWriter writer)
        {
            // Entry order is title, links, authors, contributors, categories, id, updated,
            // published, summary, content, rights, sources, then extensions.
            writer.WriteStartElement("entry");
            AtomFeed10.WriteContent(writer, "title", Title);
            foreach (AtomLink link in Links)
                AtomXml.WriteLink(writer, link);
            foreach (AtomPersonConstruct author in Authors)
                AtomXml.WritePerson(writer, "author", author, "uri");
            foreach (AtomPersonConstruct contributor in Contributors)
                AtomXml.WritePerson(writer, "contributor", contributor, "uri");
            foreach (AtomCategoryConstruct category in Categories)
                AtomFeed10.WriteCategory(writer, category);
            AtomXml.WriteUri(writer, "id", Id);
            AtomXml.WriteDate(writer, "updated", Updated);
            AtomXml.WriteDate(writer, "published", Published);
            AtomFeed10.WriteContent(writer, "summary", Summary);
            // Empty content text means the entry has no content, so no empty content element is
            // written.
            if (Content.Content.Length != 0)
                AtomFeed10.WriteContent(writer, "content", Content);
            AtomFeed10.WriteContent(writer, "rights", Rights);
            foreach (AtomSourceConstruct source in Source)
            {
                // Source title and rights are written as plain text elements, matching how
                // ReadSource keeps only their inner text. A source id equal to
                // DefaultValues.FeedUri is omitted by WriteUri.
                writer.WriteStartElement("source");
                AtomXml.WriteUri(writer, "id", source.Id);
                if (source.Title.Length != 0)
                    writer.WriteElementString("title", source.Title);
                if (source.Rights.Length != 0)
                    writer.WriteElementString("rights", source.Rights);
                AtomXml.WriteDate(writer, "updated", source.Updated);
                writer.WriteEndElement();
            }
            AtomXml.WriteScoped(writer, AdditionalElements);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Updated becomes modified and Published becomes issued. Rights, Categories and Source
        /// have no place in a 0.3 entry and are dropped.
        /// </summary>
        internal AtomEntry03 Convert()
        {
            AtomEntry03 entry = new AtomEntry03();
            entry.Title = AtomXml.To03(Title);
            entry.Id = Id;
            entry.Modified = AtomXml.Copy(Updated, "modified");
            entry.Issued = AtomXml.Copy(Published, "issued");
            entry.Summary = AtomXml.To03(Summary);
            // The content goes through the generic To03 into a new AtomContent, so an html body
            // comes out with type text/html and mode escaped.
            if (Content.Content.Length != 0)
                entry.Contents.Add(AtomXml.To03(Content, new AtomContent()));
            foreach (AtomLink link in Links)
                entry.Links.Add(AtomXml.Copy(link));
            // Authors after the first, and all contributors, are appended to the new entry's
            // contributors, as in AtomFeed10.Convert.
            entry.Author = AtomXml.People03(Authors, Contributors, entry.Contributors);
            foreach (ScopedElement element in AdditionalElements)
                entry.AdditionalElements.Add(element);
            return entry;
        }
    }
}
