/*
 * Holds the feed texts and the feed host prefix that the tests share. File writes a text to a
 * uniquely named .xml file in the temporary folder, because the library's loaders and the site
 * pages are given paths rather than strings. The two feeds differ on purpose, one per Atom
 * version, so the display, save, convert and site tests can compare their expected rows and lines
 * against known values.
 */
using System;
using System.IO;

namespace AtomTests
{
    /// <summary>Feeds the tests write for themselves, and the stand-in feed host's addresses.</summary>
    internal static class Feeds
    {
        /// <summary>
        /// Prefix that the network tests put before a page name such as atom03.xml, so it must keep
        /// its trailing slash. Nothing answers on port 8082 unless the feed host is running.
        /// </summary>
        internal const string Host = "http://127.0.0.1:8082/";

        /// <summary>
        /// Atom 0.3 feed with one entry. Its escaped title and content, its dc:subject elements and
        /// its three different UTC offsets are what the display, round-trip and convert tests
        /// check, so changing a value here means changing their expected text.
        /// </summary>
        internal const string Atom03 =
            "<feed version='0.3' xmlns='http://purl.org/atom/ns#' xmlns:dc='http://purl.org/dc/elements/1.1/'>" +
            "<title mode='escaped' type='text/html'>Test 0.3 &amp; feed</title>" +
            "<link rel='alternate' type='text/html' href='http://example.org/'/>" +
            "<author><name>Ann</name><url>http://example.org/ann</url><email>ann@example.org</email></author>" +
            "<contributor><name>Carl</name></contributor>" +
            "<id>http://example.org/feed03</id><tagline>Tag</tagline><copyright>Copy</copyright>" +
            "<modified>2026-03-04T05:06:07+05:30</modified><dc:subject>News</dc:subject>" +
            "<entry><title>Entry one</title><id>http://example.org/e1</id>" +
            "<author><name>Bob</name></author>" +
            "<modified>2026-03-04T05:06:07Z</modified><issued>2026-03-04T05:00:00-08:00</issued>" +
            "<summary>Sum</summary><content type='text/html' mode='escaped'>&lt;b&gt;Body&lt;/b&gt;</content>" +
            "<dc:subject>First</dc:subject></entry></feed>";

        /// <summary>
        /// Atom 1.0 feed with two authors, a category, a link with a length, xml:lang, xhtml
        /// content and a source element. The 1.0 display and convert tests each check one of these.
        /// </summary>
        internal const string Atom10 =
            "<feed xmlns='http://www.w3.org/2005/Atom' xmlns:dc='http://purl.org/dc/elements/1.1/' xml:lang='en'>" +
            "<title>Test 1.0 feed</title><subtitle type='html'>Sub</subtitle>" +
            "<link rel='self' type='application/atom+xml' href='http://example.org/feed10' length='12'/>" +
            "<author><name>Ann</name><uri>http://example.org/ann</uri></author><author><name>Al</name></author>" +
            "<contributor><name>Carl</name><email>carl@example.org</email></contributor>" +
            "<category term='t' label='Tee' scheme='http://example.org/cats'/>" +
            "<id>http://example.org/feed10</id><rights>Rights</rights>" +
            "<updated>2026-03-04T05:06:07+05:30</updated><dc:subject>News</dc:subject>" +
            "<entry><title>Entry one</title><id>http://example.org/e1</id><author><name>Bob</name></author>" +
            "<updated>2026-03-04T05:06:07Z</updated><published>2026-03-04T05:00:00-08:00</published>" +
            "<summary>Sum</summary><content type='xhtml'><div xmlns='http://www.w3.org/1999/xhtml'><b>Body</b></div></content>" +
            "<source><id>http://example.org/src</id><title>Src</title><updated>2026-01-01T00:00:00Z</updated></source>" +
            "<dc:subject>First</dc:subject></entry></feed>";

        /// <summary>Writes the text to a new file and gives its path.</summary>
        internal static string File(string text)
        {
            // A new GUID in "N" form (32 hex digits, no hyphens) gives every call its own name, so
            // tests running together never overwrite each other's file.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            System.IO.File.WriteAllText(path, text);
            return path;
        }
    }
}
