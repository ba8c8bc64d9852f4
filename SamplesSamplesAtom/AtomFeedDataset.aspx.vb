Option Strict On
Option Explicit On 

Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.Serialization
Imports Web20Tools

''' <summary>
''' Web page that pulls one feed row and a set of entry rows from SQL Server, using the connection
''' string and queries stored in the assembly's resources. It builds an Atom 0.3 or Atom 1.0 object
''' graph from them and parks the result in session state for a separate display page. Every
''' user-visible message is looked up from the same resources.
''' </summary>
Public Class AtomFeedDataset : Inherits Page

    ''' <summary>
    ''' Filled only when something fails. The link's client handler reveals lblError's text.
    ''' </summary>
    Protected hlViewError As HyperLink
    Protected lblError As Label

    ''' <summary>
    ''' Reads "Samples.SamplesResource" from this assembly. Keys for the connection string, both
    ''' queries and all messages come through here, so renaming a resource key means editing every
    ''' GetString call that uses it.
    ''' </summary>
    Private stringManager As New System.Resources.ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly())

#Region "Page_declare"
    Private Sub Page_Load(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup runs only on the first request. On postbacks the dropdown items, attributes and
        ' text box values come back from view state, and filling again would add the two versions
        ' a second time.
        If Not IsPostBack Then
            loadAttributes()
            ' The onclick returns the client script's result, so a false return cancels the link's
            ' own navigation.
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
        End If
    End Sub 'Page_Load

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        'required call
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub 'OnInit


    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    Private Sub InitializeComponent()
    End Sub 'InitializeComponent
#End Region


    Private Sub fillVersions()
        'this function adds the list of versions to the dropdownlist
        ddlVersions.Items.Add("Atom 0.3")
        ' btnSave_Click compares the selected text with exactly "Atom 1.0". Any other text, "Atom
        ' 0.3" included, goes to saveAtom03, so change the item text and that comparison together.
        ddlVersions.Items.Add("Atom 1.0")
    End Sub

    Private Sub loadAttributes()
        'attributes that are needed are
        ' feed query
        ' entries query
        'connectionstring
        'version
        fillVersions()
        'get a feed
        'Atom 0.3 and Atom 1.0
        ddlVersions.Attributes.Add("OnChange", "changeDropdown();")
        ' The boxes show the resource values, but btnSave_Click reads the resources again rather
        ' than these boxes.
        txtConnection.Text = stringManager.GetString("strConnectionString")
        txtFeedQuery.Text = stringManager.GetString("strFeedQuery")
        txtEntriesQuery.Text = stringManager.GetString("strEntryQuery")
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'get the starting dataset
        'create the connection to the datsource
        'get DataAdapter - dsFeed and dsEntry - Data set for the FeedDS and EntryDS
        Try
            ' The license check runs before any database work. Its two exception types have their
            ' own catches below, each showing a different message.
            License.LoadLicense()
            ' Using closes the connection even when Fill or a save method throws, before control
            ' reaches the Catch blocks.
            Using connection As SqlConnection = New SqlConnection(stringManager.GetString("strConnectionString"))
                connection.Open()
                'Get the Feed Attributes
                'Get the Entries - we put this in a dataset - which we will use to populate
                'DataAdapter - Data set for FeedDS
                Dim objAdapter As New SqlDataAdapter(stringManager.GetString("strFeedQuery"), connection)
                Dim dsFeed As New DataSet()
                ' An invariant locale keeps the dataset's culture-sensitive comparisons
                ' independent of the server's culture.
                dsFeed.Locale = System.Globalization.CultureInfo.InvariantCulture
                ' The feed query's result set lands in Tables(0), the only table the save methods
                ' read. They expect columns Title, Link, Updated, Author and Id.
                objAdapter.Fill(dsFeed)
                ''DataAdapter - Data set for EntryDS
                objAdapter = New SqlDataAdapter(stringManager.GetString("strEntryQuery"), connection)
                Dim dsEntry As New DataSet()
                dsEntry.Locale = System.Globalization.CultureInfo.InvariantCulture
                ' Entry rows are read from Tables(0) too and need Title, Link, Updated, Summary
                ' and Id.
                objAdapter.Fill(dsEntry)

                If (ddlVersions.SelectedItem.Text.Equals("Atom 1.0")) Then
                    saveAtom10(dsFeed, dsEntry)
                Else
                    saveAtom03(dsFeed, dsEntry)
                End If
            End Using
            ' On success the error link and text are cleared, so a message from an earlier failed
            ' postback does not linger.
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            hlViewError.Text = stringManager.GetString("strViewError")
            ' "#" keeps the browser on this page. The onclick handler set in Page_Load does the
            ' showing.
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseInfoException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As Exception
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strErrorCreating")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Builds an Atom 1.0 feed from the first feed row, then adds one entry per entry row.
    ''' </summary>
    Private Sub saveAtom10(ByVal dsFeed As DataSet, ByVal dsEntry As DataSet)
        Try
            'adds entries based on the dataset
            Dim feed10 As New Web20Tools.Feed.Atom.AtomFeed10
            Dim feedLink As New Web20Tools.Feed.Atom.AtomLink
            Dim fromPerson As New Web20Tools.Feed.Atom.AtomPersonConstruct
            Dim fromDate As New Web20Tools.Feed.Atom.AtomDateConstruct
            Dim counter As Integer = 0
            ' With one feed row the body runs once and reads only row 0. With zero rows it is
            ' skipped, leaving the feed without title, link, date, author or id.
            While counter < dsFeed.Tables(0).Rows.Count 'this is needed to run the loop once
                Dim fromConstruct As New Web20Tools.Feed.Atom.AtomContentConstruct("Title", dsFeed.Tables(0).Rows(0).Item("Title").ToString())
                feed10.Title = fromConstruct
                feedLink.HRef = New Web20Tools.Feed.FeedUri(dsFeed.Tables(0).Rows(0).Item("Link").ToString())
                'add the Link To the Link Collection
                feed10.Links.Add(feedLink)
                'add the Updated
                fromDate.DateTime = Convert.ToDateTime(dsFeed.Tables(0).Rows(0).Item("Updated").ToString())
                ' The date is turned into a string and parsed back, both with the current culture.
                ' A DBNull becomes an empty string, and Convert.ToDateTime then throws
                ' FormatException, which reaches the general catch.
                feed10.Updated = fromDate
                fromPerson.Name = dsFeed.Tables(0).Rows(0).Item("Author").ToString()
                'add the Author
                feed10.Authors.Add(fromPerson)
                'add the Id
                Dim uriId As New Web20Tools.Feed.FeedUri(dsFeed.Tables(0).Rows(0).Item("Id").ToString())
                feed10.Id = uriId
                counter += 1
            End While
            counter = 0
            ' counter indexes rows 0 to Count-1. An empty entry table still yields a saved feed,
            ' just with no entries.
            While counter < dsEntry.Tables(0).Rows.Count()
                Dim Entry10 As New Web20Tools.Feed.Atom.AtomEntry10
                Dim entryTitle As New Web20Tools.Feed.Atom.AtomContentConstruct("Title", dsEntry.Tables(0).Rows(counter).Item("Title").ToString())
                Entry10.Title = entryTitle
                Dim entryLink As New Web20Tools.Feed.Atom.AtomLink
                entryLink.HRef = New Web20Tools.Feed.FeedUri(dsEntry.Tables(0).Rows(counter).Item("Link").ToString())
                Entry10.Links.Add(entryLink)
                'each entry gets a date object of its own
                fromDate = New Web20Tools.Feed.Atom.AtomDateConstruct
                fromDate.DateTime = Convert.ToDateTime(dsEntry.Tables(0).Rows(counter).Item("Updated").ToString())
                Entry10.Updated = fromDate
                ' The Summary column becomes the entry summary, with the construct named
                ' "summary".
                Dim entrysummary As New Web20Tools.Feed.Atom.AtomContentConstruct("summary", dsEntry.Tables(0).Rows(counter).Item("Summary").ToString())
                Entry10.Summary = entrysummary
                'add the entry
                feed10.Entries.Add(Entry10)
                'add the Id
                Dim uriEntryId As New Web20Tools.Feed.FeedUri(dsEntry.Tables(0).Rows(counter).Item("Id").ToString())
                Entry10.Id = uriEntryId
                counter += 1
            End While
            ' Stored under "AtomFeed". Session.Add replaces any feed saved by an earlier click in
            ' the same session.
            Session.Add("AtomFeed", feed10)
            lblCreated.Text = stringManager.GetString("strCreated")
            lblCreatedBottom.Text = stringManager.GetString("strCreated")
            hlOpenXML.Text = stringManager.GetString("strClick")
            hlOpenXMLtop.Text = stringManager.GetString("strClick")
            ' Both links open AtomShowFeed.aspx in a new window; _blank keeps this page open.
            hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXML.Target = "_blank"
            hlOpenXMLtop.Target = "_blank"
            lblMsg.Text = stringManager.GetString("strBlank")
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            ' Cleared so a later request does not pick up a feed from an earlier successful click.
            Session("AtomFeed") = Nothing
        Catch ex As Exception
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strErrorCreating")
            Session("AtomFeed") = Nothing
            ' Throw keeps the original stack and hands the error to btnSave_Click's general catch,
            ' which fills lblError with its message.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Atom 0.3 counterpart of saveAtom10. The feed gets Modified instead of Updated and a single
    ''' Author instead of an Authors collection. Each entry gets Modified and Issued from the
    ''' Updated column and is added to the feed only after its Id is set.
    ''' </summary>
    Private Sub saveAtom03(ByVal dsFeed As DataSet, ByVal dsEntry As DataSet)

        Try
            'adds entries based on the dataset
            Dim feed03 As New Web20Tools.Feed.Atom.AtomFeed03
            Dim feedLink As New Web20Tools.Feed.Atom.AtomLink
            Dim fromPerson As New Web20Tools.Feed.Atom.AtomPersonConstruct
            Dim fromDate As New Web20Tools.Feed.Atom.AtomDateConstruct
            Dim counter As Integer = 0
            ' Same single-row rule as the 1.0 writer: zero feed rows skip this body.
            While counter < dsFeed.Tables(0).Rows.Count 'this is needed to run the loop once
                'add the title
                Dim fromConstruct As New Web20Tools.Feed.Atom.AtomContentConstruct("Title", dsFeed.Tables(0).Rows(0).Item("Title").ToString())
                feed03.Title = fromConstruct
                'add the Link
                feedLink.HRef = New Web20Tools.Feed.FeedUri(dsFeed.Tables(0).Rows(0).Item("Link").ToString())
                'add the Link To the Link Collection
                feed03.Links.Add(feedLink)
                'add the Modified
                fromDate.DateTime = Convert.ToDateTime(dsFeed.Tables(0).Rows(0).Item("Updated").ToString())
                ' Here the Updated column fills the 0.3 Modified element.
                feed03.Modified = fromDate
                fromPerson.Name = dsFeed.Tables(0).Rows(0).Item("Author").ToString()
                'add the Author
                feed03.Author = fromPerson
                'add the Id
                Dim uriId As New Web20Tools.Feed.FeedUri(dsFeed.Tables(0).Rows(0).Item("Id").ToString())
                feed03.Id = uriId
                counter += 1
            End While
            counter = 0
            ' Each pass builds one entry from row counter. Example: three entry rows run passes 0,
            ' 1 and 2, then stop when counter reaches 3.
            While counter < dsEntry.Tables(0).Rows.Count()
                Dim Entry03 As New Web20Tools.Feed.Atom.AtomEntry03
                Dim entryTitle As New Web20Tools.Feed.Atom.AtomContentConstruct("Title", dsEntry.Tables(0).Rows(counter).Item("Title").ToString())
                'add the Title
                Entry03.Title = entryTitle
                Dim entryLink As New Web20Tools.Feed.Atom.AtomLink
                'add the Link
                entryLink.HRef = New Web20Tools.Feed.FeedUri(dsEntry.Tables(0).Rows(counter).Item("Link").ToString())
                'add the Link To the Link Collection
                Entry03.Links.Add(entryLink)
                'add the modified
                'each entry gets a date object of its own
                fromDate = New Web20Tools.Feed.Atom.AtomDateConstruct
                fromDate.DateTime = Convert.ToDateTime(dsEntry.Tables(0).Rows(counter).Item("Updated").ToString())
                Entry03.Modified = fromDate
                'add the Issued
                fromDate.DateTime = Convert.ToDateTime(dsEntry.Tables(0).Rows(counter).Item("Updated").ToString())
                ' Issued receives the same date object as Modified, parsed again from the same
                ' Updated column, so both carry one value.
                Entry03.Issued = fromDate
                'add the Summary
                Dim entrysummary As New Web20Tools.Feed.Atom.AtomContentConstruct("summary", dsEntry.Tables(0).Rows(counter).Item("Summary").ToString())
                Entry03.Summary = entrysummary
                'add the Id
                Dim uriEntryId As New Web20Tools.Feed.FeedUri(dsEntry.Tables(0).Rows(counter).Item("Id").ToString())
                Entry03.Id = uriEntryId
                feed03.Entries.Add(Entry03)
                counter += 1
            End While
            ' Same session key as the 1.0 writer, so the display page finds whichever version was
            ' built last.
            Session.Add("AtomFeed", feed03)
            lblCreated.Text = stringManager.GetString("strCreated")
            lblCreatedBottom.Text = stringManager.GetString("strCreated")
            hlOpenXML.Text = stringManager.GetString("strClick")
            hlOpenXMLtop.Text = stringManager.GetString("strClick")
            hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXML.Target = "_blank"
            hlOpenXMLtop.Target = "_blank"
            lblMsg.Text = stringManager.GetString("strBlank")
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            ' Not rethrown, so the license message stays in lblMsg.
            Session("AtomFeed") = Nothing
        Catch ex As Exception
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strErrorCreating")
            Session("AtomFeed") = Nothing
            ' Passes every non-license failure to btnSave_Click, which puts its message in
            ' lblError.
            Throw
        End Try
    End Sub

End Class
