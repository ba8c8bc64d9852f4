using System;

namespace Web20Tools.Feed.Atom
{
    /// <summary>How the content of an Atom 0.3 construct is encoded (its "mode").</summary>
    public enum ContentMode
    {
        Xml,
        Escaped,
        Base64
    }

    /// <summary>
    /// A text construct: title, tagline/subtitle, copyright/rights, info, summary, icon, logo.
    /// </summary>
    [Serializable]
    public class AtomContentConstruct
    {
        private string content = "";
        private string type = DefaultValues.MediaType;

        /// <param name="name">The element the construct is made for ("title", "summary", ...).</param>
        public AtomContentConstruct(string name, string content)
        {
            Name = name;
            Content = content;
            Mode = DefaultValues.Mode;
        }

        public string Name { get; private set; }

        public string Content
        {
            get { return content; }
            set { content = value ?? ""; }
        }

        /// <summary>The media type as written in the feed; DefaultValues.MediaType when none.</summary>
        public string Type
        {
            get { return type; }
            set { type = value ?? DefaultValues.MediaType; }
        }

        public ContentMode Mode { get; set; }
    }

    /// <summary>The content of an entry.</summary>
    [Serializable]
    public class AtomContent : AtomContentConstruct
    {
        public AtomContent() : base("content", "")
        {
        }
    }

    /// <summary>
    /// A date as the feed writes it: the clock time and its offset from UTC.
    /// </summary>
    [Serializable]
    public class AtomDateConstruct
    {
        public AtomDateConstruct()
        {
            UtcOffset = DefaultValues.UtcOffset;
        }

        /// <param name="name">The element the date is made for ("issued", "updated", ...).</param>
        public AtomDateConstruct(string name, DateTime dateTime) : this()
        {
            Name = name;
            DateTime = dateTime;
        }

        public string Name { get; private set; }

        public DateTime DateTime { get; set; }

        public TimeSpan UtcOffset { get; set; }
    }

    /// <summary>
    /// A person: author or contributor. Url (Atom 0.3's url) and Uri (Atom 1.0's uri) are one value.
    /// </summary>
    [Serializable]
    public class AtomPersonConstruct
    {
        private string name = "";
        private string email = "";
        private FeedUri uri = DefaultValues.FeedUri;

        public string Name
        {
            get { return name; }
            set { name = value ?? ""; }
        }

        public FeedUri Url
        {
            get { return uri; }
            set { uri = value ?? DefaultValues.FeedUri; }
        }

        public FeedUri Uri
        {
            get { return Url; }
            set { Url = value; }
        }

        public string Email
        {
            get { return email; }
            set { email = value ?? ""; }
        }
    }

    /// <summary>A link of a feed or an entry.</summary>
    [Serializable]
    public class AtomLink
    {
        private string rel = DefaultValues.Relationship;
        private string type = DefaultValues.MediaType;
        private string title = "";
        private string hrefLang = DefaultValues.Language;
        private FeedUri href = DefaultValues.FeedUri;

        public AtomLink()
        {
            Length = -1;
        }

        public string Rel
        {
            get { return rel; }
            set { rel = value ?? DefaultValues.Relationship; }
        }

        public string Type
        {
            get { return type; }
            set { type = value ?? DefaultValues.MediaType; }
        }

        public FeedUri HRef
        {
            get { return href; }
            set { href = value ?? DefaultValues.FeedUri; }
        }

        public string Title
        {
            get { return title; }
            set { title = value ?? ""; }
        }

        public string HrefLang
        {
            get { return hrefLang; }
            set { hrefLang = value ?? DefaultValues.Language; }
        }

        /// <summary>The length in bytes of what the link points at; -1 when not given.</summary>
        public long Length { get; set; }
    }

    /// <summary>An Atom 1.0 category.</summary>
    [Serializable]
    public class AtomCategoryConstruct
    {
        private string term = "";
        private string label = "";
        private FeedUri scheme = DefaultValues.FeedUri;

        public string Term
        {
            get { return term; }
            set { term = value ?? ""; }
        }

        public FeedUri Scheme
        {
            get { return scheme; }
            set { scheme = value ?? DefaultValues.FeedUri; }
        }

        public string Label
        {
            get { return label; }
            set { label = value ?? ""; }
        }
    }

    /// <summary>The source feed of an Atom 1.0 entry that was copied from another feed.</summary>
    [Serializable]
    public class AtomSourceConstruct
    {
        private string title = "";
        private string rights = "";
        private FeedUri id = DefaultValues.FeedUri;

        public AtomSourceConstruct()
        {
            Updated = new AtomDateConstruct();
        }

        public FeedUri Id
        {
            get { return id; }
            set { id = value ?? DefaultValues.FeedUri; }
        }

        public string Title
        {
            get { return title; }
            set { title = value ?? ""; }
        }

        public string Rights
        {
            get { return rights; }
            set { rights = value ?? ""; }
        }

        public AtomDateConstruct Updated { get; set; }
    }

    /// <summary>An element of another namespace than the feed's own.</summary>
    [Serializable]
    public class ScopedElement
    {
        public ScopedElement(string namespacePrefix, Uri namespaceUri, string localName, string content)
        {
            NamespacePrefix = namespacePrefix ?? "";
            NamespaceUri = namespaceUri;
            LocalName = localName;
            Content = content ?? "";
        }

        public string NamespacePrefix { get; private set; }

        public Uri NamespaceUri { get; private set; }

        public string LocalName { get; private set; }

        public string Content { get; private set; }
    }
}
