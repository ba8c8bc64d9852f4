/*
 * Builds a tab-indented plain-text summary of an Atom 0.3 feed object, and separately offers a
 * static check of URL text. DisplayFeed03 puts a new StringBuilder in the strData field and
 * appends the feed-level values. It then calls DisplayEntry03, which appends one block per entry
 * to that same builder before the text is returned. Most text values pass through XMLEncoding,
 * which turns a few character entities back into characters, removes line breaks and trims; long
 * values are cut to a fixed length and "..." is added. Optional values are written only when they
 * differ from the library's DefaultValues or are non-empty.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using System.Globalization;
using System.Text.RegularExpressions;
using Web20Tools.Feed.Atom;

namespace AtomConvert
{
    public class Atom03
    {
        /// <summary>
        /// Number of characters kept from most displayed values. Longer values are cut to this
        /// length and get "..." appended, so a 60-character name prints as its first 45 characters
        /// plus "...". A few values use a literal 40 instead.
        /// </summary>
        private const int range = 45;
        /// <summary>
        /// Output buffer shared by DisplayFeed03 and DisplayEntry03. DisplayFeed03 replaces it on
        /// each call, so two summaries built at the same time on one instance would write into the
        /// same builder. DisplayEntry03 depends on DisplayFeed03 having assigned it first.
        /// </summary>
        private StringBuilder strData;

        /// <summary>
        /// Check whether url has valid format or not
        /// </summary>
        ///<param name="surl">ATOM url</param>
        ///<returns>A boolean value indicating validity of url</returns>
        public static bool CheckUrl(string surl)
        {
	        Regex objRegularExpression;
	        // A null url returns false at once, without building the regex.
	        if (surl != null)
	        {
	   
		        // Optional scheme with up to two slashes and a path, then an optional fragment
		        // after '#'; the pattern must cover the whole text.
		        objRegularExpression = new Regex(@"^(([a-zA-Z][0-9a-zA-Z+\-\.]*:)?/{0,2}[0-9a-zA-Z;/?:@&=+$\.\-_!~*'()%]+)?(#[0-9a-zA-Z;/?:@&=+$\.\-_!~*'()%]+)?$");
		        // Both groups of the pattern are optional, so an empty string matches and returns
		        // true. A fragment alone such as "#top" also matches. Any character outside the
		        // listed set, such as a space, fails the match, so "a b" returns false.
		        if (!objRegularExpression.IsMatch(surl))
		        {
                    return false;
		        }
		        else
		        {
			        return true;
		        }
	        }
	        else
	        {
		        return false;
	        }
        }

        /// <summary>
        /// Displays  Feed, Entry Elements
        /// </summary>
        public string DisplayFeed03(AtomFeed03 feed03)
        {
            // A fresh builder is made on every call, so text from an earlier call never carries
            // into this one. DisplayEntry03 later appends to this same builder.
            strData = new StringBuilder();
            strData.Append("Feed  " + Environment.NewLine);
            // The version value is compared by its text form. For any other version no Version
            // line is written, but the rest of the summary still is.
            if (feed03.Version.ToString() == "Atom03")
            {
                strData.Append(" Version\t: Atom 0.3" + Environment.NewLine);
            }
            // The Atom 0.3 namespace line is written for every feed, whatever its version.
            strData.Append(" xmlns\t\t: http://purl.org/atom/ns# " + Environment.NewLine);
            // At most one extra namespace line is written. The first feed-level additional element
            // supplies it, and entries are searched only when the feed itself has none.
            if (feed03.AdditionalElements.Count > 0)
            {
                ScopedElement scopedElement = feed03.AdditionalElements[0];
                // Length is tested on the raw URI. The first 45 characters and the "..." are then
                // decoded together as one string.
                if (scopedElement.NamespaceUri.AbsoluteUri.Length > range)
                {
                    strData.Append(" xmlns:" + scopedElement.NamespacePrefix + "\t\t: " + XMLEncoding(scopedElement.NamespaceUri.AbsoluteUri.Substring(0, range) + "..."));
                }
                else
                {
                    strData.Append(" xmlns:" + scopedElement.NamespacePrefix + "\t\t: " + XMLEncoding(scopedElement.NamespaceUri.AbsoluteUri));
                }
                strData.Append(Environment.NewLine);
            }
            else
            {
                // The first entry with any additional element supplies the namespace line, and the
                // break stops the search. Entries without additional elements add nothing here.
                foreach (AtomEntry03 atomEntry03 in feed03.Entries)
                {
                    if (atomEntry03.AdditionalElements.Count > 0)
                    {
                        ScopedElement scopedElement = atomEntry03.AdditionalElements[0];
                        if (scopedElement.NamespaceUri.AbsoluteUri.Length > range)
                        {
                            strData.Append(" xmlns:" + scopedElement.NamespacePrefix + "\t: " + XMLEncoding(scopedElement.NamespaceUri.AbsoluteUri.Substring(0, range) + "..."));
                        }
                        else if (scopedElement.NamespaceUri.AbsoluteUri.Length != 0)
                        {
                            strData.Append(" xmlns:" + scopedElement.NamespacePrefix + "\t: " + XMLEncoding(scopedElement.NamespaceUri.AbsoluteUri));
                        }
                        strData.Append(Environment.NewLine);
                        break;
                    }
                }
            }
            
            // Language is shown only when it differs from the library default. ParseLanguage
            // supplies the displayed text.
            if (feed03.XmlLang != DefaultValues.Language)
            {
                strData.Append(" Xml Language\t: " + Web20Tools.Feed.Atom.Utility.ParseLanguage(feed03.XmlLang) + Environment.NewLine);
            }
            // Title of a feed
            if (feed03.Title.Content.Length > range)
            {
                strData.Append("   Title\t: " + XMLEncoding(feed03.Title.Content.Substring(0, 40)) + "..." + Environment.NewLine);
            }
            else if (feed03.Title.Content.Length != 0)
            {
                // A title with no text writes nothing. The Mode and Type checks below are
                // independent of it, so they can appear without a Title line above them.
                strData.Append("   Title\t: " + XMLEncoding(feed03.Title.Content) + Environment.NewLine);
            }
            // Mode of Feed Title
            if (feed03.Title.Mode != DefaultValues.Mode)
            {
                strData.Append("	Mode	: " + feed03.Title.Mode + Environment.NewLine);
            }
            
            // Content Type of a Feed Title
            if (feed03.Title.Type != DefaultValues.MediaType)
            {
                strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(feed03.Title.Type) + Environment.NewLine);
            }

            // Links of a feed
            foreach (AtomLink atomLink in feed03.Links)
            {
                // Every link gets Rel and Type lines, even when they hold default values. Only
                // Href and Title are optional.
                strData.Append("   Link		" + Environment.NewLine);
                strData.Append("	Rel	: " + Web20Tools.Feed.Atom.Utility.ParseRelationship(atomLink.Rel) + Environment.NewLine);
                strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(atomLink.Type) + Environment.NewLine);
                
                // A target equal to DefaultValues.FeedUri counts as unset and is skipped.
                // Feed-level Href values are cut at 40 characters rather than at range.
                if (atomLink.HRef != DefaultValues.FeedUri)
                {
                    if (atomLink.HRef.AbsoluteUri.Length > 40)
                    {
                        strData.Append("	Href	: " + XMLEncoding(atomLink.HRef.AbsoluteUri.Substring(0, 40)) + "...");
                    }
                    else
                    {
                        strData.Append("	Href	: " + XMLEncoding(atomLink.HRef.AbsoluteUri));
                    }
                    strData.Append(Environment.NewLine);
                }
                // A link title longer than range is cut, for example 50 characters become 45 plus
                // "...". An empty title writes no line.
                if (atomLink.Title.Length > range)
                {
                    strData.Append("	Title	: " + XMLEncoding(atomLink.Title.Substring(0, range)) + "..." + Environment.NewLine);
                }
                else if (atomLink.Title.Length != 0)
                {
                    strData.Append("	Title	: " + XMLEncoding(atomLink.Title) + Environment.NewLine);
                }
            }
            // Author details
            if (feed03.Author != null)
            {
                strData.Append("   Author	" + Environment.NewLine);
                if (feed03.Author.Name.Length > range)
                {
                    strData.Append("	Name	: " + XMLEncoding(feed03.Author.Name.Substring(0, range)) + "..."  + Environment.NewLine);
                }
                else if (feed03.Author.Name.Length != 0)
                {
                    strData.Append("	Name	: " + XMLEncoding(feed03.Author.Name) + Environment.NewLine);
                }
                // The author URL is written only when it differs from DefaultValues.FeedUri, and
                // is cut at range.
                if (feed03.Author.Url != DefaultValues.FeedUri)
                {
                    if (feed03.Author.Url.AbsoluteUri.Length > range)
                    {
                        strData.Append("	Url	: " + XMLEncoding(feed03.Author.Url.AbsoluteUri.Substring(0, range)) + "..." + Environment.NewLine);
                    }
                    else
                    {
                        strData.Append("	Url	: " + XMLEncoding(feed03.Author.Url.AbsoluteUri) + Environment.NewLine);
                    }
                }
                // The value is cut at 40 and then decoded, as the other values are.
                if (feed03.Author.Email.Length > 40)
                {
                    strData.Append("	Email	: " + XMLEncoding(feed03.Author.Email.Substring(0, 40)) + "..." + Environment.NewLine);
                }
                else if (feed03.Author.Email.Length != 0)
                {
                    strData.Append("	Email	: " + XMLEncoding(feed03.Author.Email) + Environment.NewLine);
                }
            }
            // contributor details
            if (feed03.Contributors != null)
            {
                // Each contributor gets its own heading line. At feed level names are cut at
                // range, while entry contributors below show their full names.
                foreach (AtomPersonConstruct atomPerson in feed03.Contributors)
                {
                    strData.Append("   Contributor");
                    strData.Append(Environment.NewLine);
                    if (atomPerson.Name.Length > range)
                    {
                        strData.Append("	Name	: " + XMLEncoding(atomPerson.Name.Substring(0, range) + "..." ) + Environment.NewLine);
                    }
                    else if (atomPerson.Name.Length != 0)
                    {
                        strData.Append("	Name	: " + XMLEncoding(atomPerson.Name) + Environment.NewLine);
                    }
                    // As for the author, a contributor URL equal to DefaultValues.FeedUri is
                    // treated as unset.
                    if (atomPerson.Url != DefaultValues.FeedUri)
                    {
                        if (atomPerson.Url.AbsoluteUri.Length > range)
                        {
                            strData.Append("	Url	: " + XMLEncoding(atomPerson.Url.AbsoluteUri.Substring(0, range)) + "..." + Environment.NewLine);
                        }
                        else
                        {
                            strData.Append("	Url	: " + XMLEncoding(atomPerson.Url.AbsoluteUri) + Environment.NewLine);
                        }
                    }
                    if (atomPerson.Email.Length > range)
                    {
                        strData.Append("	Email	: " + XMLEncoding(atomPerson.Email.Substring(0, range)) + "..." + Environment.NewLine);
                    }
                    else if (atomPerson.Email.Length != 0)
                    {
                        strData.Append("	Email	: " + XMLEncoding(atomPerson.Email) + Environment.NewLine);
                    }
                }
            }
            // The Id is written only when set. A 50-character id prints its first 45 characters
            // followed by "...".
            if (feed03.Id != DefaultValues.FeedUri)
            {
                if (feed03.Id.AbsoluteUri.Length > range)
                {
                    strData.Append("   Id		: " + XMLEncoding(feed03.Id.AbsoluteUri.Substring(0, range)) + "...");
                }
                else
                {
                    strData.Append("   Id		: " + XMLEncoding(feed03.Id.AbsoluteUri));
                }
                strData.Append(Environment.NewLine);
            }
            if (feed03.Copyright != null)
            {
                if (feed03.Copyright.Content.Length > range)
                {
                    strData.Append("   Copyright	: " + XMLEncoding(feed03.Copyright.Content.Substring(0, range)) + "...");
                    strData.Append(Environment.NewLine);
                }
                else if (feed03.Copyright.Content.Length != 0)
                {
                    strData.Append("   Copyright	: " + XMLEncoding(feed03.Copyright.Content) + Environment.NewLine);
                }
            }
            if (feed03.Info != null)
            {
                if (feed03.Info.Content.Length > range)
                {
                    strData.Append("   Info		: " + XMLEncoding(feed03.Info.Content.Substring(0, range)) + "...");
                }
                else
                {
                    strData.Append("   Info		: " + XMLEncoding(feed03.Info.Content));
                }
                strData.Append(Environment.NewLine);
                // Mode and Type lines for Info follow the Info line and appear only when they
                // differ from the library defaults.
                if (feed03.Info.Mode != DefaultValues.Mode)
                {
                    strData.Append("	Mode	: " + feed03.Info.Mode + Environment.NewLine);
                }
                if (feed03.Info.Type != DefaultValues.MediaType)
                {
                    strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(feed03.Info.Type) + Environment.NewLine);
                }
            }
            // The modified date goes through ParseDate, which gives sortable date text followed by
            // Z or a signed offset.
            if (feed03.Modified != null)
            {
                strData.Append("   Modified	: " + ParseDate(feed03.Modified) + Environment.NewLine);
            }
            if (feed03.Tagline != null)
            {
                // With empty content no TagLine text is written, but the newline after it still
                // is, so a blank line comes before any Mode or Type.
                if (feed03.Tagline.Content.Length > range)
                {
                    strData.Append("   TagLine	: " + XMLEncoding(feed03.Tagline.Content.Substring(0, range)) + "...");
                }
                else if (feed03.Tagline.Content.Length != 0)
                {
                    strData.Append("   TagLine	: " + XMLEncoding(feed03.Tagline.Content));
                }
                strData.Append(Environment.NewLine);
                if (feed03.Tagline.Mode != DefaultValues.Mode)
                {
                    strData.Append("	Mode	: " + feed03.Tagline.Mode);
                    strData.Append(Environment.NewLine);
                }
                if (feed03.Tagline.Type != DefaultValues.MediaType)
                {
                    strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(feed03.Tagline.Type) + Environment.NewLine);
                }
            }
            // Entry blocks must come after every feed-level append, because the order of the
            // appends is the order of the lines in the summary.
            this.DisplayEntry03(feed03);

            // The returned text holds both the feed-level values and every entry block built by
            // DisplayEntry03.
            return strData.ToString();
        }

        /// <summary>
        /// Displays Entry Elements
        /// </summary>
        private void DisplayEntry03(AtomFeed03 feed03)
        {
            // A blank line separates the feed-level values from the first entry block.
            strData.Append(Environment.NewLine);
            foreach (AtomEntry03 atomEntry03 in feed03.Entries)
            {
                // Each entry block starts with an "Entry" heading and ends with the blank line
                // appended at the bottom of the loop.
                strData.Append("Entry	" + Environment.NewLine);
                if (atomEntry03.Title.Content.Length > range)
                {
                    strData.Append("   Title	: " + XMLEncoding(atomEntry03.Title.Content.Substring(0, range)) + "...");
                }
                else if (atomEntry03.Title.Content.Length != 0)
                {
                    strData.Append("   Title	: " + XMLEncoding(atomEntry03.Title.Content));
                }
                // This newline is added even when the title is empty, so an entry without a title
                // shows a blank line under its heading.
                strData.Append(Environment.NewLine);
                if (atomEntry03.Title.Mode != DefaultValues.Mode)
                {
                    strData.Append("	Mode	: " + atomEntry03.Title.Mode + Environment.NewLine);
                }
                if (atomEntry03.Title.Type != DefaultValues.MediaType)
                {
                    strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(atomEntry03.Title.Type) + Environment.NewLine);
                }
                // Unlike the feed-level loop, entry links are checked for null before being read.
                if (atomEntry03.Links != null)
                {
                    foreach (AtomLink atomLink in atomEntry03.Links)
                    {
                        // Entry links are cut at range, whereas feed-level links use 40.
                        strData.Append("   Link	 " + Environment.NewLine);
                        strData.Append("	Rel	: " + Web20Tools.Feed.Atom.Utility.ParseRelationship(atomLink.Rel) + Environment.NewLine);
                        strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(atomLink.Type) + Environment.NewLine);
                        if (atomLink.HRef != DefaultValues.FeedUri)
                        {
                            if (atomLink.HRef.AbsoluteUri.Length > range)
                            {
                                strData.Append("	Href	: " + XMLEncoding(atomLink.HRef.AbsoluteUri.Substring(0, range)) + "...");
                            }
                            else
                            {
                                strData.Append("	Href	: " + XMLEncoding(atomLink.HRef.AbsoluteUri));
                            }
                            strData.Append(Environment.NewLine);
                        }
                        if (atomLink.Title.Length > range)
                        {
                            strData.Append("	Title	: " + XMLEncoding(atomLink.Title.Substring(0, range)) + "..." + Environment.NewLine);
                        }
                        else if (atomLink.Title.Length != 0)
                        {
                            strData.Append("	Title	: " + XMLEncoding(atomLink.Title) + Environment.NewLine);
                        }
                    }
                }

                // Name and Email are read for Length directly, so they must not be null once
                // Author is set.
                if (atomEntry03.Author != null)
                {
                    strData.Append("   Author	" + Environment.NewLine);
                    if (atomEntry03.Author.Name.Length > range)
                    {
                        strData.Append("	Name	: " + XMLEncoding(atomEntry03.Author.Name.Substring(0, range)) + "...");
                        strData.Append(Environment.NewLine);
                    }
                    else if (atomEntry03.Author.Name.Length != 0)
                    {
                        strData.Append("	Name	: " + XMLEncoding(atomEntry03.Author.Name) + Environment.NewLine);
                    }
                    if (atomEntry03.Author.Uri != DefaultValues.FeedUri)
                    {
                        if (atomEntry03.Author.Url.AbsoluteUri.Length > range)
                        {
                            strData.Append("	Url	: " + XMLEncoding(atomEntry03.Author.Url.AbsoluteUri.Substring(0, range)) + "...");
                            strData.Append(Environment.NewLine);
                        }
                        else
                        {
                            strData.Append("	Url	: " + XMLEncoding(atomEntry03.Author.Url.AbsoluteUri) + Environment.NewLine);
                        }
                    }
                    if (atomEntry03.Author.Email.Length > range)
                    {
                        strData.Append("	Email	: " + XMLEncoding(atomEntry03.Author.Email.Substring(0, range)) + "...");
                        strData.Append(Environment.NewLine);
                    }
                    else if (atomEntry03.Author.Email.Length != 0)
                    {
                        strData.Append("	Email	: " + XMLEncoding(atomEntry03.Author.Email) + Environment.NewLine);
                    }
                }
                if (atomEntry03.Contributors != null)
                {
                    // Entry contributor names are printed in full, with no cut, while Url and
                    // Email are cut at range.
                    foreach (AtomPersonConstruct atomPerson in atomEntry03.Contributors)
                    {
                        // The leading newline puts a blank line before each contributor heading.
                        strData.Append(Environment.NewLine + "   Contribute	" + Environment.NewLine);
                        if (atomPerson.Name.Length != 0)
                        {
                            strData.Append("	Name	: " + XMLEncoding(atomPerson.Name) + Environment.NewLine);
                        }
                        if (atomPerson.Url != DefaultValues.FeedUri)
                        {
                            if (atomPerson.Url.AbsoluteUri.Length > range)
                            {
                                strData.Append("	Url	: " + XMLEncoding(atomPerson.Url.AbsoluteUri.Substring(0, range)) + "...");
                                strData.Append(Environment.NewLine);
                            }
                            else
                            {
                                strData.Append("	Url	: " + XMLEncoding(atomPerson.Url.AbsoluteUri) + Environment.NewLine);
                            }
                        }
                        if (atomPerson.Email.Length > range)
                        {
                            strData.Append("	Email	: " + XMLEncoding(atomPerson.Email.Substring(0, range)) + "...");
                            strData.Append(Environment.NewLine);
                        }
                        else if (atomPerson.Email.Length != 0)
                        {
                            strData.Append("	Email	: " + XMLEncoding(atomPerson.Email) + Environment.NewLine);
                        }
                    }
                }
                // An Id whose absolute text is empty is skipped, even when it differs from
                // DefaultValues.FeedUri.
                if (atomEntry03.Id != DefaultValues.FeedUri)
                {
                    if (atomEntry03.Id.AbsoluteUri.Length > range)
                    {
                        strData.Append("   Id		: " + XMLEncoding(atomEntry03.Id.AbsoluteUri.Substring(0, range)) + "...");
                        strData.Append(Environment.NewLine);
                    }
                    else if (atomEntry03.Id.AbsoluteUri.Length != 0)
                    {
                        strData.Append("   Id		: " + XMLEncoding(atomEntry03.Id.AbsoluteUri) + Environment.NewLine);
                    }
                }
                // Modified, Issued and Created each appear only when present, always in this
                // order, and each is formatted by ParseDate.
                if (atomEntry03.Modified != null)
                {
                    strData.Append("   Modified	: " + ParseDate(atomEntry03.Modified) + Environment.NewLine);
                }
                if (atomEntry03.Issued != null)
                {
                    strData.Append("   Issued	: " + ParseDate(atomEntry03.Issued) + Environment.NewLine);
                }
                if (atomEntry03.Created != null)
                {
                    strData.Append("   Created	: " + ParseDate(atomEntry03.Created) + Environment.NewLine);
                }
                if (atomEntry03.Summary != null)
                {
                    // With empty summary content the newline is still appended. Here Type is
                    // written before Mode, the reverse of the title order.
                    if (atomEntry03.Summary.Content.Length > range)
                    {
                        strData.Append("   Summary	: " + XMLEncoding(atomEntry03.Summary.Content.Substring(0, range)) + "...");
                    }
                    else if (atomEntry03.Summary.Content.Length != 0)
                    {
                        strData.Append("   Summary	: " + XMLEncoding(atomEntry03.Summary.Content));
                    }
                    strData.Append(Environment.NewLine);
                    if (atomEntry03.Summary.Type != DefaultValues.MediaType)
                    {
                        strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(atomEntry03.Summary.Type) + Environment.NewLine);
                    }
                    if (atomEntry03.Summary.Mode != DefaultValues.Mode)
                    {
                        strData.Append("	Mode	: " + atomEntry03.Summary.Mode + Environment.NewLine);
                    }
                }
                if (atomEntry03.Contents != null)
                {
                    // An entry can hold several content items, and each one gets its own Content
                    // line with optional Type and Mode lines.
                    foreach (AtomContent atomContent in atomEntry03.Contents)
                    {
                        // Each content item is cut to 40 characters, and no "..." marker is added
                        // here.
                        if (atomContent.Content.Length > 40)
                        {
                            strData.Append("   Content	: " + XMLEncoding(atomContent.Content.Substring(0, 40)));
                        }
                        else
                        {
                            strData.Append("   Content	: " + XMLEncoding(atomContent.Content));
                        }
                        strData.Append(Environment.NewLine);
                        if (atomContent.Type != DefaultValues.MediaType)
                        {
                            strData.Append("	Type	: " + Web20Tools.Feed.Atom.Utility.ParseMediaType(atomContent.Type) + Environment.NewLine);
                        }
                        if (atomContent.Mode != DefaultValues.Mode)
                        {
                            strData.Append("	Mode	: " + atomContent.Mode + Environment.NewLine);
                        }
                    }
                }
                // Only elements that have a namespace prefix and non-empty content are listed,
                // each as prefix:localname followed by the content. LocalName itself is not passed
                // through XMLEncoding.
                if (atomEntry03.AdditionalElements != null)
                {
                    foreach (ScopedElement scopedElement in atomEntry03.AdditionalElements)
                    {
                        if (scopedElement.NamespacePrefix.Length != 0)
                        {
                            if (scopedElement.Content.Length > range)
                            {
                                strData.Append("   " + XMLEncoding(scopedElement.NamespacePrefix) + ":" + scopedElement.LocalName + "	: ");
                                strData.Append(XMLEncoding(scopedElement.Content.Substring(0, range)) + "..." + Environment.NewLine);
                            }
                            else if (scopedElement.Content.Length != 0)
                            {
                                strData.Append("   " + XMLEncoding(scopedElement.NamespacePrefix) + ":" + scopedElement.LocalName + "	: ");
                                strData.Append(XMLEncoding(scopedElement.Content) + Environment.NewLine);
                            }
                        }
                    }
                }
                // The closing blank line separates this entry from the next entry, or ends the
                // summary.
                strData.Append(Environment.NewLine);
            }
        }

        /// <summary>
        /// Parse the DateTime object to string format
        /// </summary>
        ///<param name="dtDate">object of AtomDateConstruct</param>
        ///<returns>returns data at date format</returns>
        private string ParseDate(AtomDateConstruct dtDate)
        {
            // This uses the current culture. The "s" pattern is fixed, yyyy-MM-ddTHH:mm:ss, so the
            // date part does not vary with culture.
            IFormatProvider culture = CultureInfo.CurrentCulture;
            // The result is the sortable date text followed by either "Z" or a signed hh:mm
            // offset.
            string strUtcOffset = "";
            string strSign = "";
            
            // An offset equal to DefaultValues.UtcOffset is written as "Z" with no sign.
            if (dtDate.UtcOffset == DefaultValues.UtcOffset)
                strUtcOffset = "Z";
            else
            {
                // The offset's text form loses its last three characters. A text form of
                // "05:30:00" leaves "05:30", which is shown as "+05:30". "-05:00:00" leaves
                // "-05:00", which already carries its sign.
                strUtcOffset = dtDate.UtcOffset.ToString().Substring(0, dtDate.UtcOffset.ToString().Length - 3);
                strSign = "+";
                // Only a leading minus suppresses the added plus sign.
                if (strUtcOffset[0].Equals('-'))
                    strSign = string.Empty;
            }

            // The date part is built without the offset, and the sign and offset text are appended
            // right after it.
            string strDate = dtDate.DateTime.ToString("s", culture);
            // For the "05:30:00" case the output is the date text followed directly by "+05:30".
            // For the default offset it is the date text followed by "Z".
            return string.Format(culture, "{0}{1}{2}", strDate, strSign, strUtcOffset);
        }

        /// <summary>
        /// Replace html entities to existing characters 
        /// </summary>
        ///<param name="stitle">ATOM element data</param>
        ///<returns>returns XML encoded data</returns>
        private string XMLEncoding(string stitle)
        {
            // The method decodes rather than encodes: entity text is turned back into plain
            // characters, so the result can contain raw < and > characters.
            StringBuilder sb = new StringBuilder(stitle);
             // "&amp;" is replaced last, so text such as "&amp;lt;" turns into "&lt;" and is not
             // decoded twice. Line breaks are removed so that each value stays on one summary line.
             sb.Replace("&apos;", "'").Replace("&quot;", "\"").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&").Replace("\n", "").Replace("\r", "");
             // Trim removes white space left at either end after decoding, so "  A &amp; B "
             // becomes "A & B".
             return sb.ToString().Trim();
        }
    }
}
