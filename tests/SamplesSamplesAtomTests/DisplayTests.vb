Imports Samples.Samples.Atom
Imports Web20Tools.Feed.Atom
Imports Xunit

' The feed grid and the entry grid (its first entry) of AtomLoad and AtomProtected, for the
' feeds of the feed host stand-in (stubs/feedhost, 127.0.0.1:8082), as "Elements|Attributes|Value".
Public Class DisplayTests

    ''' <summary>
    ''' Base address that every relative feed path in the theory data is appended to, so
    ''' "Protected/atom10.xml" resolves below the same host as the plain samples.
    ''' </summary>
    Private Const Host As String = "http://127.0.0.1:8082/"

    ''' <summary>
    ''' Each case gives a page type, a feed path, a user name and the two expected grids. An empty
    ''' user means an anonymous load. AtomProtected is covered once anonymously and once with
    ''' credentials, so both of its load paths are compared against the same grid format as
    ''' AtomLoad.
    ''' </summary>
    <Theory>
    <InlineData(GetType(AtomLoad), "atom03.xml", "", Feed03, Entry03)>
    <InlineData(GetType(AtomLoad), "atom10.xml", "", Feed10, Entry10)>
    <InlineData(GetType(AtomProtected), "atom03.xml", "", Feed03, Entry03)>
    <InlineData(GetType(AtomProtected), "Protected/atom10.xml", "feeduser", ProtectedFeed10, ProtectedEntry10)>
    Public Sub GridsShowTheFeedAndItsFirstEntry(ByVal pageType As Type, ByVal path As String, ByVal user As String, ByVal feedRows As String, ByVal entryRows As String)
        Dim page = NewPage(pageType)
        ' An empty user picks the two-argument Load. Any other value picks the overload that also
        ' takes a user and password, and the password is the same fixed value for every case.
        Dim feed As AtomFeed = If(user = "", AtomFeed.Load(Host & path), AtomFeed.Load(Host & path, user, "feedpass"))
        ' The suffix completes the private method names on the page. An AtomFeed03 gives "03", and
        ' every other feed type falls through to "10", so atom10.xml leads to "DisplayFeed10" and
        ' "DisplayEntry10".
        Dim version As String = If(TypeOf feed Is AtomFeed03, "03", "10")
        ' Run returns Object, and the late-bound call hands it to Rows, so the display method must
        ' return a DataTable. The arrays are compared element by element in order, which means a
        ' change in row order fails the test as surely as a changed value.
        Assert.Equal(Lines(feedRows), Rows(Run(page, "DisplayFeed" & version, feed)))
        ' The same loaded feed goes to the entry method, and its grid is expected to hold only the
        ' first entry's rows.
        Assert.Equal(Lines(entryRows), Rows(Run(page, "DisplayEntry" & version, feed)))
    End Sub

    ''' <summary>
    ''' Trim drops the line break right after each constant's opening quote and any trailing
    ''' whitespace. Splitting on either CRLF or LF keeps the comparison independent of the source
    ''' file's line endings. For example, a constant holding a line break, then "Title||X", a line
    ''' break and "|Mode|Escaped" becomes {"Title||X", "|Mode|Escaped"}. With
    ''' StringSplitOptions.None, a blank line inside a constant would turn into an expected empty
    ''' row.
    ''' </summary>
    Private Shared Function Lines(ByVal text As String) As String()
        Return text.Trim().Split({vbCrLf, vbLf}, StringSplitOptions.None)
    End Function

    ' A date is shown with its offset, or "Z" when the offset is zero (ParseDate of both pages).
    Private Const Feed03 As String = "
|Version|Atom 0.3
|xmlns|http://purl.org/atom/ns#
|xmlns dc|http://purl.org/dc/elements/1.1/
|Xml Language|en
Title||Stub Atom 0.3 Feed
|Mode|Escaped
|Type|text/plain
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/index.html
|Title|Stub feed home
Author||
|Name|Alice Author
|Url|http://127.0.0.1:8082/alice
|Email|alice@example.org
Contributor||
|Name|Carl Contributor
|Url|http://127.0.0.1:8082/carl
|Email|carl@example.org
Id||http://127.0.0.1:8082/atom03.xml
Copyright||Copyright 2026 Stub Feeds
|Mode|Escaped
Info||This is an Atom 0.3 feed.
|Mode|Escaped
|Type|text/plain
Modified||2026-12-01T10:00:00+05:30
TagLine||A small Atom 0.3 feed for the samples
|Mode|Escaped
|Type|text/plain"

    ''' <summary>
    ''' An element row fills Elements and Value and leaves Attributes empty. Each of its attributes
    ''' follows as a row with an empty Elements column. Here Summary and Content list Type before
    ''' Mode, the reverse of Title, and the dc subject appears as an attribute row of Content.
    ''' </summary>
    Private Const Entry03 As String = "
Title||First 0.3 entry
|Mode|Escaped
|Type|text/plain
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/entries/03-1.html
|Title|First 0.3 entry page
Author||
|Name|Alice Author
|Url|http://127.0.0.1:8082/alice
|Email|alice@example.org
Contribute||
|Name|Carl Contributor
|Url|http://127.0.0.1:8082/carl
|Email|carl@example.org
Id||http://127.0.0.1:8082/entries/03-1
Modified||2026-12-01T10:00:00+05:30
Issued||2026-12-01T09:00:00+05:30
Created||2026-12-01T08:30:00+05:30
Summary||Summary of the first entry
|Type|text/plain
|Mode|Escaped
Content||&lt;p&gt;Content of the &lt;b&gt;first&lt;/b&gt; entry&lt;/p&gt;
|Type|text/html
|Mode|Escaped
|dc:subject|First"

    ''' <summary>
    ''' The 1.0 grid differs from 0.3: person rows use "Uri", text constructs carry a Type of "text"
    ''' and no Mode row, and repeated elements such as Category and Link each start their own
    ''' element row.
    ''' </summary>
    Private Const Feed10 As String = "
|Version|Atom 1.0
|xmlns|http://www.w3.org/2005/Atom
|Xml Language|en
|xmlns dc|http://purl.org/dc/elements/1.1/
Title||Stub Atom 1.0 Feed
|Type|text
Category||
|Term|samples
|Label|Samples
|Scheme|http://127.0.0.1:8082/categories
Category||
|Term|atom
|Label|Atom
|Scheme|about:blank
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/index.html
|Title|Stub feed home
Link||
|Rel|self
|Type|application/atom+xml
|Href|http://127.0.0.1:8082/atom10.xml
Author||
|Name|Alice Author
|Uri|http://127.0.0.1:8082/alice
|Email|alice@example.org
Contributor||
|Name|Carl Contributor
|Uri|http://127.0.0.1:8082/carl
|Email|carl@example.org
Id||http://127.0.0.1:8082/atom10.xml
Icon||http://127.0.0.1:8082/icon.png
Logo||http://127.0.0.1:8082/logo.png
Rights||Copyright 2026 Stub Feeds
|Type|text
Updated||2026-12-01T10:00:00+05:30
SubTitle||A small Atom 1.0 feed for the samples
|Type|text"

    ''' <summary>
    ''' Unlike the 0.3 entry, the dc subject appears here as two element rows, the prefix paired
    ''' with the local name and then the value on its own. The contributor block uses "Url" while
    ''' the author block uses "Uri".
    ''' </summary>
    Private Const Entry10 As String = "
Title||First 1.0 entry
|Type|text
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/entries/10-1.html
|Title|First 1.0 entry page
Link||
|Rel|related
|Type|text/html
|Href|http://127.0.0.1:8082/entries/10-1-related.html
Category||
|Term|first
|Label|First
Author||
|Name|Alice Author
|Uri|http://127.0.0.1:8082/alice
|Email|alice@example.org
Contribute||
|Name|Carl Contributor
|Url|http://127.0.0.1:8082/carl
|Email|carl@example.org
Updated||2026-12-01T10:00:00+05:30
Id||http://127.0.0.1:8082/entries/10-1
Published||2026-12-01T09:00:00+05:30
Summary||Summary of the first entry
|Type|text
Content||&lt;p&gt;Content of the &lt;b&gt;first&lt;/b&gt; entry&lt;/p&gt;
|Type|html
dc||subject
First||"

    ''' <summary>
    ''' This grid has the same shape as Feed10 but only one category and no Icon or Logo rows. Its
    ''' dates carry a non-zero offset other than the one in the plain feeds.
    ''' </summary>
    Private Const ProtectedFeed10 As String = "
|Version|Atom 1.0
|xmlns|http://www.w3.org/2005/Atom
|Xml Language|en
|xmlns dc|http://purl.org/dc/elements/1.1/
Title||Stub Protected Atom 1.0 Feed
|Type|text
Category||
|Term|protected
|Label|Protected
|Scheme|about:blank
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/index.html
|Title|Stub feed home
Link||
|Rel|self
|Type|application/atom+xml
|Href|http://127.0.0.1:8082/Protected/atom10.xml
Author||
|Name|Paula Private
|Uri|http://127.0.0.1:8082/paula
|Email|paula@example.org
Contributor||
|Name|Carl Contributor
|Uri|http://127.0.0.1:8082/carl
|Email|carl@example.org
Id||http://127.0.0.1:8082/Protected/atom10.xml
Rights||Copyright 2026 Stub Feeds
|Type|text
Updated||2026-12-02T08:00:00+01:00
SubTitle||An Atom 1.0 feed behind basic authentication
|Type|text"

    ''' <summary>
    ''' This grid has the same shape as Entry10 but with a single link and a single category. Its dc
    ''' subject value takes the final element row.
    ''' </summary>
    Private Const ProtectedEntry10 As String = "
Title||First protected entry
|Type|text
Link||
|Rel|alternate
|Type|text/html
|Href|http://127.0.0.1:8082/Protected/entries/1.html
|Title|First protected entry page
Category||
|Term|protected
|Label|Protected
Author||
|Name|Paula Private
|Uri|http://127.0.0.1:8082/paula
|Email|paula@example.org
Contribute||
|Name|Carl Contributor
|Url|http://127.0.0.1:8082/carl
|Email|carl@example.org
Updated||2026-12-02T08:00:00+01:00
Id||http://127.0.0.1:8082/Protected/entries/1
Published||2026-12-02T07:30:00+01:00
Summary||Summary of the first protected entry
|Type|text
Content||&lt;p&gt;Content of the first protected entry&lt;/p&gt;
|Type|html
dc||subject
Private||"

End Class
