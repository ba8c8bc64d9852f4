Imports System.Reflection
Imports System.Web
Imports System.Web.UI.WebControls
Imports Samples.Samples.Atom
Imports Web20Tools.ExceptionFramework
Imports Web20Tools.Feed.Atom
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A real click on each page ends at the licence check (License.LoadLicense always refuses).
Public Class LicenceTests

    ''' <summary>
    ''' Each case pairs a page with the name of its click handler. The handler is invoked by
    ''' reflection with a Nothing sender and empty event arguments, exactly as the test below does.
    ''' </summary>
    <Theory>
    <InlineData(GetType(AtomLoad), "btnLoad_Click")>
    <InlineData(GetType(AtomConvert), "btnLoad_Click")>
    <InlineData(GetType(AtomCombine), "btnAggregate_Click")>
    <InlineData(GetType(AtomFeedDataset), "btnSave_Click")>
    <InlineData(GetType(AtomStream), "btnCreate_Click")>
    <InlineData(GetType(AtomFeedAutoDiscovery), "btnDiscover_Click")>
    <InlineData(GetType(AtomAdvancedFeedAutoDiscovery), "btnDiscover_Click")>
    <InlineData(GetType(AtomProtected), "btnLoad_Click")>
    Public Sub ClickShowsTheLicenceMessage(ByVal pageType As Type, ByVal handler As String)
        Dim page = NewPage(pageType)
        Run(page, handler, Nothing, EventArgs.Empty)
        ' Both texts come from the same resource manager the page uses, so the test follows
        ' whatever the resources hold rather than fixed wording.
        Assert.Equal(Strings.GetString("strLicenseException"), Ctl(Of Label)(page, "lblMsg").Text)
        Assert.Equal(Strings.GetString("strViewError"), Ctl(Of HyperLink)(page, "hlViewError").Text)
    End Sub

    ' saveAtom03 forgets the feed kept by an earlier save; saveAtom10 keeps it.
    <Theory>
    <InlineData("Atom 0.3", Nothing)>
    <InlineData("Atom 1.0", "earlier feed")>
    Public Sub CreateShowsTheLicenceMessage(ByVal version As String, ByVal keptFeed As String)
        Dim page = NewPage(GetType(AtomCreate))
        ' fillVersions fills ddlVersions first, so the version chosen next is one of the page's
        ' own items.
        Run(page, "fillVersions")
        Ctl(Of DropDownList)(page, "ddlVersions").SelectedValue = version
        ' Seeding the session with a plain string lets the test tell apart a save that cleared the
        ' stored feed from one that left it alone.
        HttpContext.Current.Session("AtomFeed") = "earlier feed"
        Run(page, "btnSave_Click", Nothing, EventArgs.Empty)
        Assert.Equal(Strings.GetString("strLicenseException"), Ctl(Of Label)(page, "lblMsg").Text)
        Assert.Equal(keptFeed, HttpContext.Current.Session("AtomFeed"))
    End Sub

    ' These pages check the licence outside their Try: the request ends at the error page, no XML written.
    <Theory>
    <InlineData(GetType(AtomShowFeed))>
    <InlineData(GetType(AtomShowStream))>
    Public Sub XmlPagesStopBeforeWriting(ByVal pageType As Type)
        Dim page = NewPage(pageType)
        HttpContext.Current.Session("AtomFeed") = New AtomFeed10()
        ' Run goes through MethodInfo.Invoke, so an exception thrown by Page_Load arrives wrapped
        ' in TargetInvocationException. The licence exception is therefore checked as its
        ' InnerException.
        Dim refused = Assert.Throws(Of TargetInvocationException)(Sub() Run(page, "Page_Load", Nothing, EventArgs.Empty))
        Assert.IsType(Of InvalidLicenseException)(refused.InnerException)
        ' The response content type is still text/html, so the page never switched to writing XML
        ' before the exception.
        Assert.Equal("text/html", HttpContext.Current.Response.ContentType)
    End Sub

End Class
