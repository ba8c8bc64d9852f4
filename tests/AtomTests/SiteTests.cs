/*
 * Drives the ASP.NET sample pages without a web server. NewPage builds a page by reflection, fills
 * its control fields and gives it a request with an in-process session; Call then invokes its
 * handlers and helpers by name, whatever their access. A test usually opens the page through
 * Page_Load, sets controls through Get, calls one method, and reads labels, links, DataTable rows
 * or the feed kept in Session["AtomFeed"]. Expected messages come from the site's resource strings
 * through Text, so changing their wording does not break the tests. Pages that load feeds need the
 * host at Feeds.Host.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Runtime.ExceptionServices;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using Samples.Atom;
using Web20Tools.ExceptionFramework;
using Web20Tools.Feed.Atom;
using Xunit;

namespace AtomTests
{
    /// <summary>
    /// The C# site's pages run through their own code: a click stops at the licence; behind it,
    /// the methods that run after License.LoadLicense() are called on a page whose controls exist.
    /// </summary>
    public class SiteTests
    {
        /// <summary>
        /// Lookups include non-public instance members, so handlers and control fields are found
        /// whatever their access.
        /// </summary>
        private const BindingFlags Members = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
        /// <summary>
        /// Reads the site's Samples.SamplesResource strings from the assembly that holds AtomLoad.
        /// </summary>
        private static readonly ResourceManager Strings = new ResourceManager("Samples.SamplesResource", typeof(AtomLoad).Assembly);

        private static string Text(string key)
        {
            // An absent or empty entry fails the test, with the key as the message. Without this
            // check, a renamed key could pass by comparing an empty text with an empty label.
            string text = Strings.GetString(key);
            Assert.False(string.IsNullOrEmpty(text), key);
            return text;
        }

        /// <summary>A page with a new control in each control field, in a request that has a session.</summary>
        private static Page NewPage(Type type, string query = "")
        {
            // Creates the page with its parameterless constructor, without running any of the page
            // life cycle.
            Page page = (Page)Activator.CreateInstance(type);
            // DeclaredOnly limits this to the page class's own fields, leaving those of the base
            // Page alone. Each control field gets a fresh instance of its declared type, with the
            // field name as its ID.
            foreach (FieldInfo field in type.GetFields(Members | BindingFlags.DeclaredOnly))
            {
                if (typeof(Control).IsAssignableFrom(field.FieldType))
                {
                    Control control = (Control)Activator.CreateInstance(field.FieldType);
                    control.ID = field.Name;
                    field.SetValue(page, control);
                }
            }
            // The request is for the page's type name with .aspx and the given query string. The
            // response writes into a StringWriter that nothing reads.
            HttpContext context = new HttpContext(new HttpRequest("", "http://127.0.0.1/" + type.Name + ".aspx", query), new HttpResponse(new StringWriter()));
            // The arguments give a new, writable in-process session with a 20-minute timeout, so
            // pages can read and store Session["AtomFeed"].
            SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("test", new SessionStateItemCollection(),
                new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
            // Mono's Page keeps its own context; HttpContext.Current stays unset, as the configuration
            // that Mono reads while it is set is that of a hosted application.
            MethodInfo setContext = typeof(Page).GetMethod("SetContext", Members);
            if (setContext != null)
                setContext.Invoke(page, new object[] { context });
            else
                HttpContext.Current = context;
            return page;
        }

        private static object Call(object page, string method, params object[] arguments)
        {
            try
            {
                // An unknown method name makes GetMethod return null, so a misspelled name fails
                // here with a NullReferenceException.
                return page.GetType().GetMethod(method, Members).Invoke(page, arguments);
            }
            catch (TargetInvocationException e)
            {
                // Rethrows the method's own exception with its stack trace, so Assert.Throws sees,
                // for example, InvalidLicenseException rather than TargetInvocationException.
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                // Never reached, because Throw does not return; the language still needs this path
                // to end in a throw or a return.
                throw;
            }
        }

        private static void Open(Page page)
        {
            // Runs the page's load handler once, with the page as sender, before a test touches
            // its controls.
            Call(page, "Page_Load", page, EventArgs.Empty);
        }

        private static T Get<T>(object page, string field)
        {
            // A wrong field name fails with a NullReferenceException, and a wrong type with an
            // InvalidCastException.
            return (T)page.GetType().GetField(field, Members).GetValue(page);
        }

        private static string[] Rows(object table)
        {
            // Each row becomes its first three columns joined by "|". A heading row reads like
            // "Title||value", and a detail row under it like "|Type|text/html".
            return ((DataTable)table).Rows.Cast<DataRow>().Select(r => r[0] + "|" + r[1] + "|" + r[2]).ToArray();
        }

        [Theory]
        [InlineData(typeof(AtomLoad), "btnLoad_Click", null)]
        [InlineData(typeof(Samples.Atom.AtomConvert), "btnLoad_Click", null)]
        [InlineData(typeof(AtomCreate), "btnSave_Click", "Atom 0.3")]
        [InlineData(typeof(AtomCreate), "btnSave_Click", "Atom 1.0")]
        [InlineData(typeof(AtomCombine), "btnAggregate_Click", null)]
        [InlineData(typeof(AtomFeedDataset), "btnSave_Click", null)]
        [InlineData(typeof(AtomStream), "btnCreate_Click", null)]
        [InlineData(typeof(AtomFeedAutoDiscovery), "btnDiscover_Click", null)]
        [InlineData(typeof(AtomAdvancedFeedAutoDiscovery), "btnDiscover_Click", null)]
        [InlineData(typeof(AtomProtected), "btnLoad_Click", null)]
        public void AClickStopsAtTheLicenceWithItsMessage(Type type, string handler, string version)
        {
            // Each handler listed is expected to catch the licence refusal and show the licence
            // message with a link to the error, rather than let the exception escape.
            Page page = NewPage(type);
            Open(page);
            // AtomCreate runs once with each version selected, so both of its save paths reach the
            // licence.
            if (version != null)
                Get<DropDownList>(page, "ddlVersions").SelectedValue = version;
            Call(page, handler, page, EventArgs.Empty);
            Assert.Equal(Text("strLicenseException"), Get<Label>(page, "lblMsg").Text);
            Assert.Equal(Text("strViewError"), Get<HyperLink>(page, "hlViewError").Text);
        }

        [Theory]
        [InlineData(typeof(AtomShowFeed))]
        [InlineData(typeof(AtomShowStream))]
        public void TheXmlPagesStopAtTheLicenceBeforeWriting(Type type)
        {
            string feed = Feeds.File(Feeds.Atom10);
            // The feed path goes into the url query parameter and the loaded feed into the
            // session, so whichever one the page reads is present. Here the refusal is expected to
            // escape Page_Load instead of becoming a message.
            Page page = NewPage(type, "url=" + HttpUtility.UrlEncode(feed));
            page.Session["AtomFeed"] = AtomFeed.Load(feed);
            Assert.Throws<InvalidLicenseException>(() => Open(page));
        }

        [Theory]
        [InlineData(typeof(AtomLoad))]
        [InlineData(typeof(AtomProtected))]
        public void DisplayGivesTheRowsOfA03FeedAndItsFirstEntry(Type type)
        {
            // A second entry is appended after the first, so the test shows that only the first
            // entry's rows are returned.
            AtomFeed03 feed = (AtomFeed03)AtomFeed.Load(Feeds.File(Feeds.Atom03.Replace("</entry>", "</entry><entry><title>Entry two</title></entry>")));
            Page page = NewPage(type);
            // Values stay HTML-encoded, as the &amp; in the title shows. The feed's dc:subject
            // gives no row here, unlike the entry's.
            Assert.Equal(new[] {
                "|Version|Atom 0.3", "|xmlns|http://purl.org/atom/ns#", "|xmlns dc|http://purl.org/dc/elements/1.1/",
                "Title||Test 0.3 &amp; feed", "|Mode|Escaped", "|Type|text/html",
                "Link||", "|Rel|alternate", "|Type|text/html", "|Href|http://example.org/",
                "Author||", "|Name|Ann", "|Url|http://example.org/ann", "|Email|ann@example.org",
                "Contributor||", "|Name|Carl", "Id||http://example.org/feed03", "Copyright||Copy",
                "Modified||2026-03-04T05:06:07+05:30", "TagLine||Tag" }, Rows(Call(page, "DisplayFeed03", feed)));
            // Content that was parsed as bold markup is encoded again for display.
            Assert.Equal(new[] {
                "Title||Entry one", "Author||", "|Name|Bob", "Id||http://example.org/e1",
                "Modified||2026-03-04T05:06:07Z", "Issued||2026-03-04T05:00:00-08:00", "Summary||Sum",
                "Content||&lt;b&gt;Body&lt;/b&gt;", "|Type|text/html", "|Mode|Escaped", "|dc:subject|First" }, Rows(Call(page, "DisplayEntry03", feed)));
        }

        [Theory]
        [InlineData(typeof(AtomLoad))]
        [InlineData(typeof(AtomProtected))]
        public void DisplayGivesTheRowsOfA10FeedAndItsFirstEntry(Type type)
        {
            // As with 0.3, the appended second entry must not show up in the entry rows.
            AtomFeed10 feed = (AtomFeed10)AtomFeed.Load(Feeds.File(Feeds.Atom10.Replace("</entry>", "</entry><entry><title>Entry two</title></entry>")));
            Page page = NewPage(type);
            // Each author gets a heading row of its own, and the subtitle's type follows the
            // subtitle as a detail row.
            Assert.Equal(new[] {
                "|Version|Atom 1.0", "|xmlns|http://www.w3.org/2005/Atom", "|Xml Language|en", "|xmlns dc|http://purl.org/dc/elements/1.1/",
                "Title||Test 1.0 feed", "Category||", "|Term|t", "|Label|Tee", "|Scheme|http://example.org/cats",
                "Link||", "|Rel|self", "|Type|application/atom+xml", "|Href|http://example.org/feed10", "|Length|12",
                "Author||", "|Name|Ann", "|Uri|http://example.org/ann", "Author||", "|Name|Al",
                "Contributor||", "|Name|Carl", "|Email|carl@example.org", "Id||http://example.org/feed10", "Rights||Rights",
                "Updated||2026-03-04T05:06:07+05:30", "SubTitle||Sub", "|Type|html" }, Rows(Call(page, "DisplayFeed10", feed)));
            // The xhtml content is shown as its encoded div markup. The entry's dc:subject comes
            // out as two rows: the prefix and name first, then the value.
            Assert.Equal(new[] {
                "Title||Entry one", "Author||", "|Name|Bob", "Updated||2026-03-04T05:06:07Z", "Id||http://example.org/e1",
                "Published||2026-03-04T05:00:00-08:00", "Summary||Sum",
                "Content||&lt;div xmlns=&quot;http://www.w3.org/1999/xhtml&quot;&gt;&lt;b&gt;Body&lt;/b&gt;&lt;/div&gt;", "|Type|xhtml",
                "Source||", "|Id|http://example.org/src", "|Title|Src", "|Updated|2026-01-01T00:00:00Z",
                "dc||subject", "First||" }, Rows(Call(page, "DisplayEntry10", feed)));
        }

        [Theory]
        [InlineData(Feeds.Host + "atom03.xml", "1.0", typeof(AtomFeed10))]
        [InlineData(Feeds.Host + "atom10.xml", "0.3", typeof(AtomFeed03))]
        [InlineData(Feeds.Host + "atom03.xml", "0.3", null)]
        [InlineData(Feeds.Host + "atom10.xml", "1.0", null)]
        [InlineData("127.0.0.1:8082/atom03.xml", "1.0", typeof(AtomFeed10))]
        public void ConvertKeepsTheFeedInTheOtherVersionOrSaysItIsAlreadyThere(string address, string target, Type converted)
        {
            // Converts a feed from the host, either chosen from a list or typed in, to the version
            // selected in ddlConvertVer.
            Page page = NewPage(typeof(Samples.Atom.AtomConvert));
            Open(page);
            DropDownList ddlConvertVer = Get<DropDownList>(page, "ddlConvertVer");
            // The fresh drop-down gets both target versions, so that SelectedValue can choose one
            // of them.
            ddlConvertVer.Items.Add("1.0");
            ddlConvertVer.Items.Add("0.3");
            ddlConvertVer.SelectedValue = target;
            bool typed = !address.StartsWith("http://");
            Get<RadioButton>(page, "rdSelectUrl").Checked = !typed;
            Get<RadioButton>(page, "rdEnterUrl").Checked = typed;
            if (typed)
                Get<TextBox>(page, "txtURL").Text = address;
            else
                Get<DropDownList>(page, "ddlURL").SelectedValue = address;
            Call(page, "Convert");
            object kept = page.Session["AtomFeed"];
            // Converting a feed to its own version shows strFeedMsg with the target filled in, and
            // keeps no feed in the session.
            if (converted == null)
            {
                Assert.Equal(string.Format(Text("strFeedMsg"), target), Get<Label>(page, "lblMsg").Text);
                Assert.Null(kept);
                return;
            }
            // Otherwise the session holds the feed in the other version, with the title the host
            // gives that source feed.
            Assert.IsType(converted, kept);
            string title = kept is AtomFeed10 ? ((AtomFeed10)kept).Title.Content : ((AtomFeed03)kept).Title.Content;
            Assert.Equal(address.Contains("03") ? "Stub Atom 0.3 Feed" : "Stub Atom 1.0 Feed", title);
            Assert.Equal(Text("strCreated"), Get<Label>(page, "lblCreated").Text);
            Assert.Equal("AtomShowFeed.aspx", Get<HyperLink>(page, "hlOpenXML").NavigateUrl);
            if (typed)
                Assert.Equal("http://" + address, Get<TextBox>(page, "txtURL").Text);
        }

        /// <summary>
        /// Each case filters the entry built below, with title "Atom News Today" and summary "Short
        /// summary", by ddlitem, ddloption and the keyword. The cases show four rules: matching
        /// ignores case ("NEWS" is contained), an empty keyword starts every title, Equals trims
        /// the keyword (" atom news today " equals the title), and Content is compared with the
        /// summary.
        /// </summary>
        [Theory]
        [InlineData("", "Title", "StartsWith", true)]
        [InlineData("atom", "Title", "StartsWith", true)]
        [InlineData("news", "Title", "StartsWith", false)]
        [InlineData("today", "Title", "EndsWith", true)]
        [InlineData("news", "Title", "EndsWith", false)]
        [InlineData("NEWS", "Title", "Contains", true)]
        [InlineData("weather", "Title", "Contains", false)]
        [InlineData(" atom news today ", "Title", "Equals", true)]
        [InlineData("atom news", "Title", "Equals", false)]
        [InlineData("sports", "Title", "NotEquals", true)]
        [InlineData("ATOM NEWS TODAY", "Title", "NotEquals", false)]
        [InlineData("short", "Content", "StartsWith", true)]
        [InlineData("summary", "Content", "StartsWith", false)]
        [InlineData("summary", "Content", "EndsWith", true)]
        [InlineData("short", "Content", "EndsWith", false)]
        [InlineData("ORT SUM", "Content", "Contains", true)]
        [InlineData("long", "Content", "Contains", false)]
        [InlineData("short summary", "Content", "Equals", true)]
        [InlineData("short", "Content", "Equals", false)]
        [InlineData("long summary", "Content", "NotEquals", true)]
        [InlineData("Short Summary", "Content", "NotEquals", false)]
        public void CombineKeepsTheEntriesThatTheFilterAccepts(string keyword, string item, string option, bool kept)
        {
            Page page = NewPage(typeof(AtomCombine));
            Open(page);
            Get<DropDownList>(page, "ddlitem").SelectedValue = item;
            Get<DropDownList>(page, "ddloption").SelectedValue = option;
            Get<TextBox>(page, "txtKeyword").Text = keyword;
            AtomEntry10 entry = new AtomEntry10();
            entry.Title = new AtomContentConstruct("title", "Atom News Today");
            entry.Summary = new AtomContentConstruct("summary", "Short summary");
            // ApplyConstraint returns true when the filter keeps the entry.
            Assert.Equal(kept, Call(page, "ApplyConstraint", entry));
        }

        [Theory]
        [InlineData("Contains", false)]
        [InlineData("NotEquals", true)]
        public void CombineFiltersTheContentOfAnEntryWithoutSummary(string option, bool kept)
        {
            Page page = NewPage(typeof(AtomCombine));
            Open(page);
            Get<DropDownList>(page, "ddlitem").SelectedValue = "Content";
            Get<DropDownList>(page, "ddloption").SelectedValue = option;
            Get<TextBox>(page, "txtKeyword").Text = "news";
            AtomEntry10 entry = new AtomEntry10();
            entry.Title = new AtomContentConstruct("title", "Atom News Today");
            // Without a summary, Contains "news" is false on Content even though the title
            // contains it, while NotEquals is true.
            Assert.Equal(kept, Call(page, "ApplyConstraint", entry));
        }

        [Fact]
        public void CombineAddsTheSampleOrTheTypedAddressAndRemovesTheSelectedOne()
        {
            Page page = NewPage(typeof(AtomCombine));
            Open(page);
            ListBox lbURL = Get<ListBox>(page, "lbURL");
            // The item at index 1 of the sample list is added first, then the typed text, which
            // has no scheme.
            Get<DropDownList>(page, "ddlUrls").SelectedIndex = 1;
            Call(page, "btnAddUrls_Click", page, EventArgs.Empty);
            Get<RadioButton>(page, "rdddl").Checked = false;
            Get<RadioButton>(page, "rdtxt").Checked = true;
            Get<TextBox>(page, "txtEnterUrl").Text = "127.0.0.1:8082/atom03.xml";
            Call(page, "btnAddUrls_Click", page, EventArgs.Empty);
            // The list keeps the order of adding, and the typed text is stored as the full
            // strAtom03Url value. The text box is then reset to the strHttp text.
            Assert.Equal(new[] { Text("strAtom10Url"), Text("strAtom03Url") }, lbURL.Items.Cast<ListItem>().Select(i => i.Value));
            Assert.Equal(Text("strHttp"), Get<TextBox>(page, "txtEnterUrl").Text);
            // Removing the selected first item leaves only the feed that was typed in.
            lbURL.SelectedIndex = 0;
            Call(page, "btnRemove_Click", page, EventArgs.Empty);
            Assert.Equal(new[] { Text("strAtom03Url") }, lbURL.Items.Cast<ListItem>().Select(i => i.Value));
        }

        /// <summary>
        /// Builds a one-table DataSet: the first array gives the column names, and each later array
        /// gives one row of strings. At least one array is needed, for the column names.
        /// </summary>
        private static DataSet Table(params string[][] rows)
        {
            DataSet set = new DataSet();
            DataTable table = set.Tables.Add();
            foreach (string column in rows[0])
                table.Columns.Add(column);
            foreach (string[] row in rows.Skip(1))
                table.Rows.Add(row);
            return set;
        }

        [Theory]
        [InlineData("saveAtom03")]
        [InlineData("saveAtom10")]
        public void DatasetBuildsTheFeedFromTheRowsOfBothQueries(string method)
        {
            // Page_Load is not run; the save method is called directly with a table for the feed
            // and a table for its entries.
            Page page = NewPage(typeof(AtomFeedDataset));
            DataSet feed = Table(new[] { "Title", "Link", "Updated", "Author", "Id" },
                new[] { "Db feed", "http://example.org/", "2006-08-01T10:00:00", "Ann", "http://example.org/feed" });
            DataSet entries = Table(new[] { "Title", "Link", "Updated", "Summary", "Id" },
                new[] { "One", "http://example.org/1", "2006-08-01T10:00:00", "First", "http://example.org/1" },
                new[] { "Two", "http://example.org/2", "2006-08-02T10:00:00", "Second", "http://example.org/2" });
            // Updated is parsed for each row separately, which the day of month ending each line
            // shows: 1 for the feed and the first entry, 2 for the second entry.
            Call(page, method, feed, entries);
            object kept = page.Session["AtomFeed"];
            Assert.Equal(Text("strCreated"), Get<Label>(page, "lblCreated").Text);
            Assert.Equal("AtomShowFeed.aspx", Get<HyperLink>(page, "hlOpenXMLtop").NavigateUrl);
            List<string> found = new List<string>();
            // The 0.3 feed keeps a single Author and a Modified time, while the 1.0 feed keeps a
            // list of Authors and an Updated time. Both are reduced to the same line shape for
            // comparison.
            if (method == "saveAtom03")
            {
                AtomFeed03 f = Assert.IsType<AtomFeed03>(kept);
                found.Add(f.Title.Content + " " + f.Links[0].HRef + " " + f.Author.Name + " " + f.Id + " " + f.Modified.DateTime.Day);
                found.AddRange(f.Entries.Select(e => e.Title.Content + " " + e.Links[0].HRef + " " + e.Summary.Content + " " + e.Id + " " + e.Modified.DateTime.Day));
            }
            else
            {
                AtomFeed10 f = Assert.IsType<AtomFeed10>(kept);
                found.Add(f.Title.Content + " " + f.Links[0].HRef + " " + f.Authors[0].Name + " " + f.Id + " " + f.Updated.DateTime.Day);
                found.AddRange(f.Entries.Select(e => e.Title.Content + " " + e.Links[0].HRef + " " + e.Summary.Content + " " + e.Id + " " + e.Updated.DateTime.Day));
            }
            Assert.Equal(new[] {
                "Db feed http://example.org/ Ann http://example.org/feed 1",
                "One http://example.org/1 First http://example.org/1 1", "Two http://example.org/2 Second http://example.org/2 2" }, found);
        }
    }
}
