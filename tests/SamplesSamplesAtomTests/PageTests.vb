Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports Samples.Samples.Atom
Imports Web20Tools.Feed.Atom
Imports Xunit

' What the pages do behind the licence check, through their own methods.
Public Class PageTests

    ' AtomConvert.Convert: a sample or a typed address (without "http://"), to the other version or to its own.
    <Theory>
    <InlineData("http://127.0.0.1:8082/atom03.xml", "1.0", GetType(AtomFeed10))>
    <InlineData("127.0.0.1:8082/atom10.xml", "0.3", GetType(AtomFeed03))>
    <InlineData("http://127.0.0.1:8082/atom10.xml", "1.0", Nothing)>
    <InlineData("http://127.0.0.1:8082/atom03.xml", "0.3", Nothing)>
    Public Sub ConvertKeepsTheFeedInTheOtherVersion(ByVal address As String, ByVal target As String, ByVal converted As Type)
        Dim page = NewPage(GetType(AtomConvert))
        ' fillURLs fills ddlURL so that a sample address can then be selected from it.
        Run(page, "fillURLs")
        If address.StartsWith("http://") Then
            Ctl(Of RadioButton)(page, "rdSelectUrl").Checked = True
            Ctl(Of DropDownList)(page, "ddlURL").SelectedValue = address
        Else
            Ctl(Of RadioButton)(page, "rdEnterUrl").Checked = True
            Ctl(Of TextBox)(page, "txtURL").Text = address
        End If
        Dim versions = Ctl(Of DropDownList)(page, "ddlConvertVer")
        ' The target list is filled by hand with both versions so that either target can be
        ' selected.
        versions.Items.Add("0.3") : versions.Items.Add("1.0") : versions.SelectedValue = target

        ' Convert is called directly rather than through the click handler, which ends at the
        ' licence check.
        Run(page, "Convert")

        Dim kept As Object = HttpContext.Current.Session("AtomFeed")
        ' Converting a feed to its own version stores nothing in the session and instead shows
        ' strFeedMsg formatted with the target, for example "1.0" for atom10.xml.
        If converted Is Nothing Then
            Assert.Null(kept)
            Assert.Equal(String.Format(Strings.GetString("strFeedMsg"), target), Ctl(Of Label)(page, "lblMsg").Text)
        Else
            Assert.IsType(converted, kept)
            ' kept is typed Object, so Entries is resolved late-bound. The converted stub feeds
            ' hold two entries.
            Assert.Equal(2, kept.Entries.Count)
            Assert.Equal("", Ctl(Of Label)(page, "lblMsg").Text)
            Assert.Equal(Strings.GetString("strCreated"), Ctl(Of Label)(page, "lblCreated").Text)
            Assert.Equal("AtomShowFeed.aspx", Ctl(Of HyperLink)(page, "hlOpenXML").NavigateUrl)
            If Not address.StartsWith("http://") Then Assert.Equal("http://" & address, Ctl(Of TextBox)(page, "txtURL").Text)
        End If
    End Sub

    ' AtomConvert.Convert loads a typed https address as typed (the feed host has no TLS, so the load fails).
    <Fact>
    Public Sub ConvertKeepsATypedHttpsAddress()
        Dim page = NewPage(GetType(AtomConvert))
        Ctl(Of RadioButton)(page, "rdEnterUrl").Checked = True
        Ctl(Of TextBox)(page, "txtURL").Text = "https://127.0.0.1:8082/atom10.xml"
        ' The failed load surfaces through the reflective call as TargetInvocationException.
        Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Run(page, "Convert"))
        Assert.Equal("https://127.0.0.1:8082/atom10.xml", Ctl(Of TextBox)(page, "txtURL").Text)
    End Sub

    ' AtomFeedDataset.saveAtom03/saveAtom10 on the rows of the feed query and the entries query.
    <Theory>
    <InlineData("saveAtom03", GetType(AtomFeed03))>
    <InlineData("saveAtom10", GetType(AtomFeed10))>
    Public Sub DatasetRowsBecomeAFeed(ByVal method As String, ByVal feedType As Type)
        Dim dsFeed As New DataSet(), dsEntry As New DataSet()
        ' The feed query is reduced to one row whose columns are looked up by name: Title, Link,
        ' Updated, Author and Id.
        dsFeed.Tables.Add().Columns.AddRange({New DataColumn("Title"), New DataColumn("Link"), New DataColumn("Updated"), New DataColumn("Author"), New DataColumn("Id")})
        dsFeed.Tables(0).Rows.Add("Feeds from the database", "http://127.0.0.1:8082/index.html", "2026-12-01T10:00:00", "Database Author", "http://127.0.0.1:8082/db/feed")
        ' The entries table swaps Author for Summary, and its two rows carry different times so
        ' that the second entry can be identified.
        dsEntry.Tables.Add().Columns.AddRange({New DataColumn("Title"), New DataColumn("Link"), New DataColumn("Updated"), New DataColumn("Summary"), New DataColumn("Id")})
        dsEntry.Tables(0).Rows.Add("First database entry", "http://127.0.0.1:8082/db/entries/1.html", "2026-12-01T10:00:00", "Summary of the first database entry", "http://127.0.0.1:8082/db/entries/1")
        dsEntry.Tables(0).Rows.Add("Second database entry", "http://127.0.0.1:8082/db/entries/2.html", "2026-11-30T15:30:00", "Summary of the second database entry", "http://127.0.0.1:8082/db/entries/2")
        Dim page = NewPage(GetType(AtomFeedDataset))

        ' Both datasets are passed as the method's two arguments, feed first and entries second.
        Run(page, method, dsFeed, dsEntry)

        Dim feed As Object = HttpContext.Current.Session("AtomFeed")
        Assert.IsType(feedType, feed)
        Assert.Equal("Feeds from the database", feed.Title.Content)
        Assert.Equal("http://127.0.0.1:8082/index.html", feed.Links(0).HRef.AbsoluteUri)
        ' A 0.3 feed has a single Author, while a 1.0 feed has an Authors collection whose first
        ' item is checked.
        Assert.Equal("Database Author", If(TypeOf feed Is AtomFeed03, feed.Author, feed.Authors(0)).Name)
        Assert.Equal("http://127.0.0.1:8082/db/feed", feed.Id.AbsoluteUri)
        Assert.Equal(2, feed.Entries.Count)
        ' Entries(1) must be the second data row, which shows the rows are turned into entries in
        ' table order.
        Dim entry As Object = feed.Entries(1)
        Assert.Equal("Second database entry", entry.Title.Content)
        Assert.Equal("http://127.0.0.1:8082/db/entries/2.html", entry.Links(0).HRef.AbsoluteUri)
        Assert.Equal("Summary of the second database entry", entry.Summary.Content)
        Assert.Equal("http://127.0.0.1:8082/db/entries/2", entry.Id.AbsoluteUri)
        Dim updated = If(TypeOf feed Is AtomFeed03, feed.Modified, feed.Updated)
        ' Only the DateTime part is compared, so the offset the page attaches to the date does not
        ' matter.
        Assert.Equal(New DateTime(2026, 12, 1, 10, 0, 0), updated.DateTime)
        Assert.Equal(New DateTime(2026, 11, 30, 15, 30, 0), If(TypeOf feed Is AtomFeed03, entry.Modified, entry.Updated).DateTime)
        Assert.Equal(Strings.GetString("strCreated"), Ctl(Of Label)(page, "lblCreated").Text)
        Assert.Equal("AtomShowFeed.aspx", Ctl(Of HyperLink)(page, "hlOpenXMLtop").NavigateUrl)
    End Sub

    ' AtomCombine.ApplyConstraint: each element and operation of the filter, and an empty keyword.
    <Theory>
    <InlineData("Title", "StartsWith", "first", True)>
    <InlineData("Title", "EndsWith", "ENTRY", True)>
    <InlineData("Title", "Contains", "2.0", False)>
    <InlineData("Title", "Equals", " first 1.0 entry ", True)>
    <InlineData("Title", "NotEquals", "First 1.0 entry", False)>
    <InlineData("Content", "StartsWith", "entry", False)>
    <InlineData("Content", "EndsWith", "first entry", True)>
    <InlineData("Content", "Contains", "of the", True)>
    <InlineData("Content", "Equals", "Summary", False)>
    <InlineData("Content", "NotEquals", "another summary", True)>
    <InlineData("Content", "Equals", "", True)>
    Public Sub FilterKeepsTheMatchingEntries(ByVal element As String, ByVal operation As String, ByVal keyword As String, ByVal kept As Boolean)
        ' The data shows how ApplyConstraint matches. The comparison ignores case, since "first"
        ' and "ENTRY" both match. Equals trims the keyword, since " first 1.0 entry " matches. The
        ' Content element is tested against the entry's summary, since "first entry" ends "Summary
        ' of the first entry".
        Dim page = NewPage(GetType(AtomCombine))
        ' FillUrls prepares the page's lists before the element and operation are selected by
        ' value.
        Run(page, "FillUrls")
        Ctl(Of DropDownList)(page, "ddlitem").SelectedValue = element
        Ctl(Of DropDownList)(page, "ddloption").SelectedValue = operation
        Ctl(Of TextBox)(page, "txtKeyword").Text = keyword
        Dim entry As New AtomEntry10()
        entry.Title = New AtomContentConstruct("title", "First 1.0 entry")
        entry.Summary = New AtomContentConstruct("summary", "Summary of the first entry")
        ' ApplyConstraint returns whether the entry is kept, and it reads the filter straight from
        ' the three controls set above.
        Assert.Equal(kept, Run(page, "ApplyConstraint", entry))
    End Sub

    ' An entry without a summary: the Content filter keeps it only for Not Equals.
    <Theory>
    <InlineData("Contains", False)>
    <InlineData("NotEquals", True)>
    Public Sub FilterTakesAnEntryWithoutSummary(ByVal operation As String, ByVal kept As Boolean)
        ' The title contains "news" if case is ignored, but the Content filter does not look at
        ' the title. An entry with no summary therefore fails Contains and passes NotEquals.
        Dim page = NewPage(GetType(AtomCombine))
        Run(page, "FillUrls")
        Ctl(Of DropDownList)(page, "ddlitem").SelectedValue = "Content"
        Ctl(Of DropDownList)(page, "ddloption").SelectedValue = operation
        Ctl(Of TextBox)(page, "txtKeyword").Text = "news"
        Dim entry As New AtomEntry10()
        entry.Title = New AtomContentConstruct("title", "Atom News Today")
        Assert.Equal(kept, Run(page, "ApplyConstraint", entry))
    End Sub

    ' AtomCombine's list of addresses to aggregate: a sample, typed addresses (without "http://", with "https://"), then one removed.
    <Fact>
    Public Sub AddressesAreAddedAndRemoved()
        Dim page = NewPage(GetType(AtomCombine))
        Run(page, "FillUrls")
        Dim list = Ctl(Of ListBox)(page, "lbURL"), typed = Ctl(Of TextBox)(page, "txtEnterUrl")
        Ctl(Of RadioButton)(page, "rdddl").Checked = True
        ' The sample is selected by its resource value, and the expected list below shows that
        ' this value is the 1.0 feed address.
        Ctl(Of DropDownList)(page, "ddlUrls").SelectedValue = Strings.GetString("strAtom10Url")
        Run(page, "btnAddUrls_Click", Nothing, EventArgs.Empty)
        Ctl(Of RadioButton)(page, "rdddl").Checked = False
        Ctl(Of RadioButton)(page, "rdtxt").Checked = True
        typed.Text = "127.0.0.1:8082/atom03.xml"
        Run(page, "btnAddUrls_Click", Nothing, EventArgs.Empty)
        Assert.Equal("http://", typed.Text)
        typed.Text = "https://127.0.0.1:8082/atom03.xml"
        Run(page, "btnAddUrls_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"http://127.0.0.1:8082/atom10.xml", "http://127.0.0.1:8082/atom03.xml", "https://127.0.0.1:8082/atom03.xml"}, list.Items.Cast(Of ListItem)().Select(Function(i) i.Value))
        list.SelectedIndex = 0
        ' btnRemove_Click removes the selected item, here the first one, and leaves the others in
        ' their order.
        Run(page, "btnRemove_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"http://127.0.0.1:8082/atom03.xml", "https://127.0.0.1:8082/atom03.xml"}, list.Items.Cast(Of ListItem)().Select(Function(i) i.Value))
    End Sub

End Class
