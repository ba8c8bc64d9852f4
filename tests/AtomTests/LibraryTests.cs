/*
 * Exercises the Atom library and the console example, both against feeds written to temporary
 * files and against the host at Feeds.Host. Most file tests parse Feeds.Atom03 or Feeds.Atom10 and
 * compare the text summaries built by Atom03.DisplayFeed03 and Atom10.DisplayFeed10. Those
 * summaries also serve as a fingerprint: save-and-load is checked by comparing the summary before
 * and after. The network tests expect the host to serve atom03.xml, atom10.xml, index.html,
 * nofeeds.html and a password-protected folder.
 */
using System;
using System.IO;
using System.Net;
using AtomConvert;
using Web20Tools.ExceptionFramework;
using Web20Tools.Feed;
using Web20Tools.Feed.Atom;
using Web20Tools.Feed.Crawler;
using Xunit;

namespace AtomTests
{
    /// <summary>
    /// The tests that reach Feeds.Host fail with network errors when the host is not running; the
    /// tests that only use files do not need it.
    /// </summary>
    public class LibraryTests
    {
        /// <summary>
        /// Expected summary lines are built with the platform's newline, so they match whatever
        /// line ending the summaries contain on the machine running the tests.
        /// </summary>
        private static string NL = Environment.NewLine;

        /// <summary>
        /// Runs the console example's Main with one address and returns everything it printed; Main
        /// must return 0. Console.Out is swapped for a StringWriter and restored in the finally
        /// block, so a failed assertion does not leave later output captured.
        /// </summary>
        private static string Example(string address)
        {
            StringWriter output = new StringWriter();
            TextWriter console = Console.Out;
            Console.SetOut(output);
            try
            {
                Assert.Equal(0, Program.Main(new[] { address }));
            }
            finally
            {
                Console.SetOut(console);
            }
            return output.ToString();
        }

        [Fact]
        public void ExamplePrintsTheSummaryOfEitherVersion()
        {
            // The host serves each version under a fixed title, so each summary must name both its
            // version and that title.
            string summary03 = Example(Feeds.Host + "atom03.xml");
            Assert.Contains(" Version\t: Atom 0.3", summary03);
            Assert.Contains("   Title\t: Stub Atom 0.3 Feed", summary03);
            string summary10 = Example(Feeds.Host + "atom10.xml");
            Assert.Contains(" Version\t: Atom 1.0", summary10);
            Assert.Contains("   Title\t: Stub Atom 1.0 Feed", summary10);
        }

        [Fact]
        public void CheckUrlRefusesANullAddressAndTextThatIsNoAddress()
        {
            // A null and a text that is not a URL both give false rather than an exception.
            Assert.False(Atom03.CheckUrl(null));
            Assert.False(Atom03.CheckUrl("not an address"));
            Assert.True(Atom03.CheckUrl(Feeds.Host + "atom03.xml"));
        }

        [Fact]
        public void DisplayFeed03SummarisesAFeedFromAFile()
        {
            // The cast expects AtomFeed.Load to return an AtomFeed03 for a 0.3 document; the test
            // fails at the cast otherwise.
            string summary = new Atom03().DisplayFeed03((AtomFeed03)AtomFeed.Load(Feeds.File(Feeds.Atom03)));
            Assert.Contains(" xmlns:dc\t\t: http://purl.org/dc/elements/1.1/" + NL, summary);
            // The &amp; entity in the source comes out as a plain &. The title's escaped mode and
            // its text/html type then each get an indented line of their own.
            Assert.Contains("   Title\t: Test 0.3 & feed" + NL + "\tMode\t: Escaped" + NL + "\tType\t: text/html" + NL, summary);
            Assert.Contains("   Contributor" + NL + "\tName\t: Carl" + NL, summary);
            Assert.Contains("   Modified\t: 2026-03-04T05:06:07+05:30" + NL, summary);
            // An entry title with the default mode and type has no Mode or Type line.
            Assert.Contains("   Title\t: Entry one" + NL + "   Author", summary);
            Assert.Contains("   Modified\t: 2026-03-04T05:06:07Z" + NL + "   Issued\t: 2026-03-04T05:00:00-08:00" + NL, summary);
            // Escaped content is shown unescaped, followed by its type and then its mode, the
            // reverse of the feed title's order.
            Assert.Contains("   Content\t: <b>Body</b>" + NL + "\tType\t: text/html" + NL + "\tMode\t: Escaped" + NL, summary);
            Assert.Contains("   dc:subject\t: First" + NL, summary);
        }

        [Fact]
        public void DisplayFeed10SummarisesAFeedFromAFile()
        {
            string summary = new Atom10().DisplayFeed10(AtomFeed10.Load(Feeds.File(Feeds.Atom10)));
            Assert.Contains(" Xml Language\t: en" + NL, summary);
            Assert.Contains("\tTerm\t: t" + NL + "\tLabel\t: Tee" + NL + "\tScheme\t: http://example.org/cats" + NL, summary);
            Assert.Contains("\tHref\t: http://example.org/feed10" + NL + "\tLength\t: 12" + NL, summary);
            Assert.Contains("   Contributor", summary);
            Assert.Contains("   Updated\t: 2026-03-04T05:06:07+05:30" + NL, summary);
            Assert.Contains("   Published\t: 2026-03-04T05:00:00-08:00" + NL, summary);
            Assert.Contains("\tTitle\t: Src" + NL + "\tUpdated\t: 2026-01-01T00:00:00Z" + NL, summary);
        }

        [Fact]
        public void SummariesCutLongValues()
        {
            // Sixty characters is longer than every cut length checked below: 40, 45 and 50.
            string sixty = new string('a', 60);
            AtomFeed03 feed03 = new AtomFeed03();
            feed03.Title = new AtomContentConstruct("title", sixty);
            AtomLink link = new AtomLink();
            link.HRef = new FeedUri("http://example.org/" + sixty);
            feed03.Links.Add(link);
            AtomEntry03 entry03 = new AtomEntry03();
            AtomContent content = new AtomContent();
            content.Content = sixty;
            entry03.Contents.Add(content);
            feed03.Entries.Add(entry03);
            // Longer than 40 only with its spaces: it is cut before the spaces are trimmed.
            feed03.Author = new AtomPersonConstruct();
            // Cutting to 40 characters keeps the 3 leading spaces, the 18-character address and 19
            // spaces. Trimming then leaves only the address, and "..." marks that a cut took
            // place.
            feed03.Author.Email = "   author@example.org                     ";
            string summary03 = new Atom03().DisplayFeed03(feed03);
            Assert.Contains("\tEmail\t: author@example.org..." + NL, summary03);
            Assert.Contains("   Title\t: " + sixty.Substring(0, 40) + "..." + NL, summary03);
            Assert.Contains("\tHref\t: " + ("http://example.org/" + sixty).Substring(0, 40) + "..." + NL, summary03);
            // Entry content is also cut to 40 characters, but with no "..." after it.
            Assert.Contains("   Content\t: " + sixty.Substring(0, 40) + NL, summary03);

            AtomFeed10 feed10 = new AtomFeed10();
            feed10.Title = new AtomContentConstruct("title", sixty);
            AtomEntry10 entry10 = new AtomEntry10();
            entry10.Title = new AtomContentConstruct("title", sixty);
            feed10.Entries.Add(entry10);
            string summary10 = new Atom10().DisplayFeed10(feed10);
            // In the 1.0 summary the feed title is cut at 45 characters and the entry title at 50,
            // each followed by "...".
            Assert.Contains("   Title\t: " + sixty.Substring(0, 45) + "..." + NL, summary10);
            Assert.Contains("   Title\t: " + sixty.Substring(0, 50) + "..." + NL, summary10);
        }

        /// <summary>
        /// Saves the feed into memory with the Save of its own version, decodes the bytes as UTF-8
        /// and writes them to a file, because Load takes a path.
        /// </summary>
        private static AtomFeed SavedAndLoaded(AtomFeed feed)
        {
            MemoryStream stream = new MemoryStream();
            if (feed is AtomFeed10)
                ((AtomFeed10)feed).Save(stream);
            else
                ((AtomFeed03)feed).Save(stream);
            return AtomFeed.Load(Feeds.File(System.Text.Encoding.UTF8.GetString(stream.ToArray())));
        }

        [Fact]
        public void SaveThenLoadKeepsTheValues()
        {
            AtomFeed03 feed03 = AtomFeed03.Load(Feeds.File(Feeds.Atom03));
            // Equal summaries before and after show that every value the summary prints survives
            // the round trip. Values the summary does not print are not checked here.
            Assert.Equal(new Atom03().DisplayFeed03(feed03), new Atom03().DisplayFeed03((AtomFeed03)SavedAndLoaded(feed03)));
            AtomFeed10 feed10 = AtomFeed10.Load(Feeds.File(Feeds.Atom10));
            Assert.Equal(new Atom10().DisplayFeed10(feed10), new Atom10().DisplayFeed10((AtomFeed10)SavedAndLoaded(feed10)));
        }

        [Fact]
        public void ConvertCarriesTheValuesToTheOtherVersion()
        {
            // Converts the 0.3 file to 1.0 first, then the 1.0 file to 0.3 further below.
            AtomFeed10 to10 = AtomFeed03.Load(Feeds.File(Feeds.Atom03)).Convert(AtomVersion.Atom10);
            Assert.Equal("Test 0.3 & feed", to10.Title.Content);
            Assert.Equal("html", to10.Title.Type);
            Assert.Equal("Tag", to10.Subtitle.Content);
            Assert.Equal("Copy", to10.Rights.Content);
            Assert.Equal("http://example.org/ann", to10.Authors[0].Uri.AbsoluteUri);
            // The +05:30 offset is kept: 5 × 60 + 30 = 330 minutes.
            Assert.Equal(TimeSpan.FromMinutes(330), to10.Updated.UtcOffset);
            // The feed's dc:subject is carried over as the first additional element.
            Assert.Equal("News", to10.AdditionalElements[0].Content);
            AtomEntry10 entry10 = to10.Entries[0];
            Assert.Equal(TimeSpan.FromHours(-8), entry10.Published.UtcOffset);
            Assert.Equal("<b>Body</b>", entry10.Content.Content);
            Assert.Equal("html", entry10.Content.Type);
            Assert.Equal("Bob", entry10.Authors[0].Name);

            AtomFeed03 to03 = AtomFeed10.Load(Feeds.File(Feeds.Atom10)).Convert(AtomVersion.Atom03);
            // Going the other way, the first of the two authors becomes the single Author. The
            // second author is listed among the contributors, ahead of the feed's own contributor.
            Assert.Equal("Ann", to03.Author.Name);
            Assert.Equal(new[] { "Al", "Carl" }, new[] { to03.Contributors[0].Name, to03.Contributors[1].Name });
            // The html subtitle becomes an escaped text/html tagline.
            Assert.Equal("text/html", to03.Tagline.Type);
            Assert.Equal(ContentMode.Escaped, to03.Tagline.Mode);
            Assert.Equal("Rights", to03.Copyright.Content);
            // DateTime keeps the clock time written in the feed rather than shifting it to UTC.
            // The issued time, written with -08:00, likewise stays at hour 5 below.
            Assert.Equal(new DateTime(2026, 3, 4, 5, 6, 7), to03.Modified.DateTime);
            AtomEntry03 entry03 = to03.Entries[0];
            Assert.Equal(new DateTime(2026, 3, 4, 5, 0, 0), entry03.Issued.DateTime);
            // xhtml content becomes application/xhtml+xml content; the test only requires the bold
            // markup to be inside it.
            Assert.Equal("application/xhtml+xml", entry03.Contents[0].Type);
            Assert.Contains("<b>Body</b>", entry03.Contents[0].Content);

            // Converting a feed to the version it already has throws ArgumentException.
            Assert.Throws<ArgumentException>(() => to03.Convert(AtomVersion.Atom03));
        }

        [Theory]
        [InlineData(Feeds.Host + "missing.xml", "404")]
        [InlineData(Feeds.Host + "Protected/atom10.xml", "401")]
        [InlineData(Feeds.Host + "nofeeds.html", "")]
        [InlineData("<rss version='2.0'/>", "not an Atom feed")]
        public void LoadOfABrokenFeedRaisesAtomReaderException(string address, string cause)
        {
            // Inline feed text, recognised by its leading <, is written to a file first; the other
            // cases are addresses on the feed host.
            if (address.StartsWith("<"))
                address = Feeds.File(address);
            AtomReaderException ex = Assert.Throws<AtomReaderException>(() => AtomFeed.Load(address));
            // Each cause must appear in the message. The empty cause for the page without feeds
            // only requires that the exception is raised.
            Assert.Contains(cause, ex.Message);
        }

        [Fact]
        public void LoadWithUserAndPasswordReadsAProtectedFeed()
        {
            // The same protected address that fails with 401 without credentials loads when the
            // user and password are passed.
            AtomFeed feed = AtomFeed.Load(Feeds.Host + "Protected/atom10.xml", "feeduser", "feedpass");
            Assert.Equal("Stub Protected Atom 1.0 Feed", ((AtomFeed10)feed).Title.Content);
        }

        [Fact]
        public void LicenceRefusesEveryKey()
        {
            // A key with an owner is refused as an invalid licence, and a blank key is refused as
            // bad licence information. Loading the licence with no arguments is refused the same
            // way as the blank key.
            Assert.Throws<InvalidLicenseException>(() => AtomLicenseContext.LoadLicenseInfo("License Key", "License Owner"));
            Assert.Throws<InvalidLicenseInfoException>(() => AtomLicenseContext.LoadLicenseInfo(" ", "License Owner"));
            Assert.Throws<InvalidLicenseInfoException>(() => Web20Tools.Licensing.License.LoadLicense());
        }

        [Fact]
        public void DiscoverListsTheFeedsThePageAnnounces()
        {
            // Plain discovery reads the page's announcements. The test expects two feeds: the 0.3
            // feed first, then the 1.0 feed with its title, type and content type.
            FeedInfoCollection feeds = AtomFeed.Discover(new Uri(Feeds.Host + "index.html"));
            Assert.Equal(2, feeds.Count);
            Assert.Equal(Feeds.Host + "atom03.xml", feeds[0].FeedUrl.AbsoluteUri);
            Assert.Equal("Stub Atom 1.0 Feed", feeds[1].FeedTitle);
            // The type name is compared in upper case, so its casing does not matter.
            Assert.Equal("ATOM", feeds[1].FeedType.ToString().ToUpper());
            Assert.Equal("application/atom+xml", feeds[1].FeedContentType);
        }

        [Fact]
        public void AdvancedDiscoverAddsLinkedFeedsUnlessRestricted()
        {
            Uri page = new Uri(Feeds.Host + "index.html");
            // Advanced discovery with the last argument false also follows the page's links and
            // finds a third feed, reached through localhost rather than 127.0.0.1. With the last
            // argument true the count stays at 2.
            FeedInfoCollection feeds = AtomFeed.Discover(page, true, false);
            Assert.Equal(3, feeds.Count);
            Assert.Equal("http://localhost:8082/atom10.xml", feeds[2].FeedUrl.AbsoluteUri);
            Assert.Equal(2, AtomFeed.Discover(page, true, true).Count);
        }

        [Fact]
        public void DiscoverOfAPageWithoutFeedsIsEmptyAndOfNoAnswerThrows()
        {
            // A page without feeds gives an empty collection rather than an error. Nothing answers
            // on port 9 of the local machine, and the resulting WebException reaches the caller.
            Assert.Empty(AtomFeed.Discover(new Uri(Feeds.Host + "nofeeds.html"), true, false));
            Assert.Throws<WebException>(() => AtomFeed.Discover(new Uri("http://127.0.0.1:9/")));
        }
    }
}
