/*
 * Reads and writes the element, attribute and text forms that AtomFeed03, AtomFeed10 and their
 * entries share, and converts constructs between the two versions' ways of typing content. Readers
 * take an XmlElement and a base URI taken from the feed's address. Writers take the XmlWriter that
 * a feed's Save gets from Writer. The content, date and person writers write nothing for null, and
 * optional URIs and attributes are skipped while they hold their DefaultValues values. Parse turns
 * fetched bytes into the root element at the start of reading, and the conversion helpers fill new
 * construct objects rather than changing their input.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Xml;

namespace Web20Tools.Feed.Atom
{
    /// <summary>
    /// Reads and writes the constructs that both Atom versions share; the version's namespace and
    /// its name for a person's address ("url" or "uri") are handed in.
    /// </summary>
    internal static class AtomXml
    {
        /// <summary>
        /// Returns null rather than GetAttribute's empty string, so callers can tell a missing
        /// attribute from an empty one.
        /// </summary>
        internal static string Attribute(XmlElement element, string name)
        {
            return element.HasAttribute(name) ? element.GetAttribute(name) : null;
        }

        /// <summary>Markup is kept as it stands; plain text is read decoded.</summary>
        internal static string Text(XmlElement element)
        {
            // Only direct element children count. For example, "a <b>bold</b> word" has an element
            // child and comes back as its markup, while text holding "&lt;b&gt;" has no element
            // child and comes back decoded as "<b>".
            foreach (XmlNode child in element.ChildNodes)
            {
                if (child.NodeType == XmlNodeType.Element)
                {
                    return element.InnerXml;
                }
            }
            return element.InnerText;
        }

        internal static FeedUri Uri(string text, Uri baseUri)
        {
            // Whitespace around the element text is removed first. When baseUri is null, relative
            // text goes to FeedUri unchanged.
            text = text.Trim();
            // A relative address is taken relative to the feed's own address.
            if (baseUri != null && !System.Uri.IsWellFormedUriString(text, UriKind.Absolute))
                return new FeedUri(new Uri(baseUri, text).AbsoluteUri);
            return new FeedUri(text);
        }

        internal static T ReadContent<T>(XmlElement element, T construct) where T : AtomContentConstruct
        {
            // The construct's name is left as given; only content, type and mode are filled in,
            // and Type is null when the attribute is absent.
            construct.Content = Text(element);
            construct.Type = Attribute(element, "type");
            string mode = Attribute(element, "mode");
            if (mode != null)
            {
                // The match ignores case, so "escaped" and "Escaped" both match a ContentMode
                // member. A value that matches none throws, and AtomFeed.Load wraps that in an
                // AtomReaderException.
                construct.Mode = (ContentMode)Enum.Parse(typeof(ContentMode), mode.Trim(), true);
            }
            return construct;
        }

        internal static AtomContentConstruct ReadContent(XmlElement element)
        {
            // The element's local name becomes the construct's name, so a tagline keeps "tagline"
            // through conversion.
            return ReadContent(element, new AtomContentConstruct(element.LocalName, ""));
        }

        internal static AtomDateConstruct ReadDate(XmlElement element)
        {
            // A date without a zone is taken as UTC.
            DateTimeOffset date = DateTimeOffset.Parse(element.InnerText.Trim(),
                CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal);
            // DateTime holds the clock time at the stated offset, not UTC, and the offset is kept
            // separately. For example, 12:30 at -07:00 gives DateTime 12:30 and an offset of minus
            // seven hours, which WriteDate writes back with "-07:00". Text that doesn't parse
            // throws, and AtomFeed.Load wraps the error.
            AtomDateConstruct construct = new AtomDateConstruct(element.LocalName, date.DateTime);
            construct.UtcOffset = date.Offset;
            return construct;
        }

        internal static AtomPersonConstruct ReadPerson(XmlElement element, string uriName, Uri baseUri)
        {
            AtomPersonConstruct person = new AtomPersonConstruct();
            // Only children in the person element's own namespace count, so the same code serves
            // both versions. A repeated name, address or email keeps the last value.
            foreach (XmlElement child in Children(element, element.NamespaceURI))
            {
                if (child.LocalName == "name")
                    person.Name = child.InnerText;
                else if (child.LocalName == uriName)
                    person.Url = Uri(child.InnerText, baseUri);
                else if (child.LocalName == "email")
                    person.Email = child.InnerText;
            }
            return person;
        }

        internal static AtomLink ReadLink(XmlElement element, Uri baseUri)
        {
            // Rel, type, title and hreflang are null when absent. href is resolved against the
            // feed address, and a length that isn't an integer throws, which AtomFeed.Load wraps.
            AtomLink link = new AtomLink();
            link.Rel = Attribute(element, "rel");
            link.Type = Attribute(element, "type");
            link.Title = Attribute(element, "title");
            link.HrefLang = Attribute(element, "hreflang");
            if (element.HasAttribute("href"))
                link.HRef = Uri(element.GetAttribute("href"), baseUri);
            if (element.HasAttribute("length"))
                link.Length = Int64.Parse(element.GetAttribute("length"), CultureInfo.InvariantCulture);
            return link;
        }

        internal static ScopedElement ReadScoped(XmlElement element)
        {
            // Only the inner text is kept, so nested markup in an extension element is flattened.
            return new ScopedElement(element.Prefix, new Uri(element.NamespaceURI, UriKind.RelativeOrAbsolute),
                element.LocalName, element.InnerText);
        }

        /// <summary>The child elements of the given namespace.</summary>
        internal static Collection<XmlElement> Children(XmlElement element, string namespaceUri)
        {
            // Only direct children are examined; text, comments and deeper elements are skipped.
            Collection<XmlElement> children = new Collection<XmlElement>();
            foreach (XmlNode child in element.ChildNodes)
            {
                if (child.NodeType == XmlNodeType.Element && child.NamespaceURI == namespaceUri)
                    children.Add((XmlElement)child);
            }
            return children;
        }

        /// <summary>The child elements of other namespaces than the given one.</summary>
        internal static Collection<ScopedElement> Scoped(XmlElement element, string namespaceUri)
        {
            Collection<ScopedElement> scoped = new Collection<ScopedElement>();
            foreach (XmlNode child in element.ChildNodes)
            {
                // An element in no namespace also differs from the Atom namespace, so it is
                // collected here as an extension.
                if (child.NodeType == XmlNodeType.Element && child.NamespaceURI != namespaceUri)
                    scoped.Add(ReadScoped((XmlElement)child));
            }
            return scoped;
        }

        internal static XmlElement Parse(byte[] document)
        {
            XmlDocument xml = new XmlDocument();
            // With no resolver, external resources such as a referenced DTD are not fetched while
            // the document loads. A malformed document throws XmlException, which AtomFeed.Load
            // wraps.
            xml.XmlResolver = null;
            xml.Load(new System.IO.MemoryStream(document));
            return xml.DocumentElement;
        }

        internal static XmlWriter Writer(System.IO.Stream stream)
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            // false means no byte order mark is written before the XML.
            settings.Encoding = new System.Text.UTF8Encoding(false);
            settings.Indent = true;
            return XmlWriter.Create(stream, settings);
        }

        internal static void WriteContent(XmlWriter writer, string name, AtomContentConstruct construct, bool raw, bool withMode)
        {
            if (construct == null)
                return;
            writer.WriteStartElement(name);
            // The type attribute is left out while it equals DefaultValues.MediaType. Mode is
            // written only when withMode is set, as it is for 0.3, and when it isn't the default;
            // it goes out lowercased, so Escaped is written as "escaped".
            if (construct.Type != DefaultValues.MediaType)
                writer.WriteAttributeString("type", construct.Type);
            if (withMode && construct.Mode != DefaultValues.Mode)
                writer.WriteAttributeString("mode", construct.Mode.ToString().ToLowerInvariant());
            // Raw content is written without escaping and must already be well-formed XML for the
            // output to parse; other content is escaped by WriteString.
            if (raw)
                writer.WriteRaw(construct.Content);
            else
                writer.WriteString(construct.Content);
            writer.WriteEndElement();
        }

        internal static void WriteDate(XmlWriter writer, string name, AtomDateConstruct date)
        {
            if (date == null)
                return;
            // A zero offset is written as "Z". Otherwise the sign is added by hand, because the
            // hh\:mm format prints only the size of the offset, so minus five and a half hours
            // becomes "-05:30". Fractional seconds are not written.
            string offset = date.UtcOffset == TimeSpan.Zero ? "Z"
                : (date.UtcOffset < TimeSpan.Zero ? "-" : "+") + date.UtcOffset.ToString(@"hh\:mm", CultureInfo.InvariantCulture);
            writer.WriteElementString(name, date.DateTime.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + offset);
        }

        internal static void WriteUri(XmlWriter writer, string name, FeedUri uri)
        {
            // DefaultValues.FeedUri means unset, so the element is omitted.
            if (uri != DefaultValues.FeedUri)
                writer.WriteElementString(name, uri.AbsoluteUri);
        }

        internal static void WritePerson(XmlWriter writer, string name, AtomPersonConstruct person, string uriName)
        {
            if (person == null)
                return;
            writer.WriteStartElement(name);
            // The name element is always written, even when empty. The address uses the version's
            // element name and is omitted when unset; the email is omitted when empty.
            writer.WriteElementString("name", person.Name);
            WriteUri(writer, uriName, person.Url);
            if (person.Email.Length != 0)
                writer.WriteElementString("email", person.Email);
            writer.WriteEndElement();
        }

        internal static void WriteLink(XmlWriter writer, AtomLink link)
        {
            writer.WriteStartElement("link");
            // rel is always written; a length of -1 means unknown and is left out.
            writer.WriteAttributeString("rel", link.Rel);
            if (link.Type != DefaultValues.MediaType)
                writer.WriteAttributeString("type", link.Type);
            if (link.HRef != DefaultValues.FeedUri)
                writer.WriteAttributeString("href", link.HRef.AbsoluteUri);
            if (link.HrefLang != DefaultValues.Language)
                writer.WriteAttributeString("hreflang", link.HrefLang);
            if (link.Title.Length != 0)
                writer.WriteAttributeString("title", link.Title);
            if (link.Length != -1)
                writer.WriteAttributeString("length", link.Length.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();
        }

        internal static void WriteScoped(XmlWriter writer, Collection<ScopedElement> elements)
        {
            foreach (ScopedElement element in elements)
            {
                // Each extension is written back as a text-only element under its own prefix and
                // namespace.
                writer.WriteElementString(element.NamespacePrefix, element.LocalName,
                    element.NamespaceUri.OriginalString, element.Content);
            }
        }

        /// <summary>Atom 0.3 media type of a construct to its Atom 1.0 type.</summary>
        internal static AtomContentConstruct To10(AtomContentConstruct construct)
        {
            if (construct == null)
                return null;
            // The AtomContent subclass is kept, so AtomEntry03.Convert can cast the result. The
            // construct's name is kept, but its mode is not copied.
            AtomContentConstruct converted = construct is AtomContent ? new AtomContent() : new AtomContentConstruct(construct.Name, "");
            converted.Content = construct.Content;
            switch (construct.Type)
            {
                case "text/plain": converted.Type = "text"; break;
                case "text/html": converted.Type = "html"; break;
                case "application/xhtml+xml": converted.Type = "xhtml"; break;
                default: converted.Type = construct.Type; break;
            }
            // Escaped 0.3 content whose type is still DefaultValues.MediaType after the mapping is
            // typed html.
            if (construct.Mode == ContentMode.Escaped && converted.Type == DefaultValues.MediaType)
                converted.Type = "html";
            return converted;
        }

        /// <summary>Atom 1.0 type of a construct to its Atom 0.3 media type and mode.</summary>
        internal static T To03<T>(AtomContentConstruct construct, T converted) where T : AtomContentConstruct
        {
            // The caller must pass a non-null construct; the one-argument overload checks for
            // null. "html" also sets mode Escaped so the 0.3 writer emits a mode attribute. "text"
            // and "xhtml" leave the mode as the new construct had it, and any other type passes
            // through unchanged.
            converted.Content = construct.Content;
            switch (construct.Type)
            {
                case "text": converted.Type = "text/plain"; break;
                case "html": converted.Type = "text/html"; converted.Mode = ContentMode.Escaped; break;
                case "xhtml": converted.Type = "application/xhtml+xml"; break;
                default: converted.Type = construct.Type; break;
            }
            return converted;
        }

        internal static AtomContentConstruct To03(AtomContentConstruct construct)
        {
            return construct == null ? null : To03(construct, new AtomContentConstruct(construct.Name, ""));
        }

        internal static AtomLink Copy(AtomLink link)
        {
            // A new link with every field assigned, so adding it to another feed's Links doesn't
            // share the AtomLink object.
            AtomLink copy = new AtomLink();
            copy.Rel = link.Rel;
            copy.Type = link.Type;
            copy.HRef = link.HRef;
            copy.Title = link.Title;
            copy.HrefLang = link.HrefLang;
            copy.Length = link.Length;
            return copy;
        }

        internal static AtomPersonConstruct Copy(AtomPersonConstruct person)
        {
            if (person == null)
                return null;
            AtomPersonConstruct copy = new AtomPersonConstruct();
            copy.Name = person.Name;
            copy.Url = person.Url;
            copy.Email = person.Email;
            return copy;
        }

        /// <summary>
        /// Atom 0.3 has one author: the first is returned; the other authors, then the
        /// contributors, are copied into the 0.3 contributors.
        /// </summary>
        internal static AtomPersonConstruct People03(Collection<AtomPersonConstruct> authors,
            Collection<AtomPersonConstruct> contributors, Collection<AtomPersonConstruct> contributors03)
        {
            // Starts at 1 because authors[0] is returned as the single 0.3 author.
            for (int i = 1; i < authors.Count; i++)
                contributors03.Add(Copy(authors[i]));
            foreach (AtomPersonConstruct contributor in contributors)
                contributors03.Add(Copy(contributor));
            // A copy is returned, so the 0.3 person is a separate object from the 1.0 one.
            return authors.Count > 0 ? Copy(authors[0]) : null;
        }

        internal static AtomDateConstruct Copy(AtomDateConstruct date, string name)
        {
            if (date == null)
                return null;
            // The copy takes the target version's element name, for example "modified" becomes
            // "updated". DateTime and offset are kept as they are.
            AtomDateConstruct copy = new AtomDateConstruct(name, date.DateTime);
            copy.UtcOffset = date.UtcOffset;
            return copy;
        }
    }
}
