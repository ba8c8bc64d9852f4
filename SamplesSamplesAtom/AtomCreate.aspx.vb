' Code-behind for a page that builds a one-entry Atom feed, in either the 0.3 or the 1.0 format,
' from values typed into a form. On the first request Page_Load fills the text boxes from the
' resource file, fills the version list and registers client script. When Save is clicked,
' btnSave_Click reads the chosen version and calls saveAtom03 or saveAtom10. Each of these loads
' the license, builds the feed and its entry, stores the feed in session state under "AtomFeed",
' and then sets the labels and links that show either success or the error message.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Resources
Imports System.Reflection
Imports Web20Tools
Imports Web20Tools.Feed
Imports Web20Tools.Feed.Atom
Imports Web20Tools.ExceptionFramework

''' <summary>
''' Server controls are declared here and in the designer region. Their Handles clauses wire the
''' events, which is why InitializeComponent can stay empty.
''' </summary>
Public Class AtomCreate
    Inherits System.Web.UI.Page

    Protected WithEvents txtFeedTitle As TextBox
    Protected WithEvents txtEntryModified As TextBox
    Protected WithEvents lblEntryIssue As Label
    Protected WithEvents txtEntryIssued As TextBox
    Protected WithEvents lblCreated As Label
    Protected WithEvents txtEntrySummary As TextBox
    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXMLtop As HyperLink
    Protected WithEvents btnSave As Button
    Protected WithEvents txtEntryId As TextBox
    Protected WithEvents lblMsg As Label
    Protected WithEvents lblColon As Label
    Protected WithEvents lblEntryId As Label
    Protected WithEvents ddlVersions As DropDownList
    Protected btnModified03 As System.Web.UI.WebControls.Button
    Protected WithEvents txtEntryLinkHref As TextBox
    Protected WithEvents txtEntryTitle As TextBox

    ''' <summary>
    ''' A new instance is created for each page object, so each request loads from the embedded
    ''' "Samples.SamplesResource" resources. Every visible message and default value below comes
    ''' from a key looked up here.
    ''' </summary>
    Dim stringManager As ResourceManager = New ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly())

    ''' <summary>
    ''' Setup runs only on the first GET. On postbacks, view state restores the dropdown items, text
    ''' box values and added attributes, so adding them again would duplicate the two version items.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            ' The client handler calls clearLables and then returns the result of showVersionDiv.
            ' A false return cancels the default change behaviour in the browser.
            ddlVersions.Attributes.Add("OnChange", "clearLables(); return showVersionDiv();")
            loadDefaultValues()
            fillVersions()

            ' If clearLables returns false, the browser cancels the submit, so btnSave_Click never
            ' runs.
            btnSave.Attributes.Add("OnClick", "return clearLables();")
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
            ' The key "Start" is used again in btnSave_Click. That is not a conflict, because the
            ' two registrations happen on different requests.
            RegisterStartupScript("Start", "<script language=JavaScript>showVersionDiv();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Default values are only placed in the boxes, so the user can edit any of them before saving.
    ''' The feed link and the feed and entry ids share the "strFeedLink" resource.
    ''' </summary>
    Private Sub loadDefaultValues()
        txtFeedTitle.Text = stringManager.GetString("strFeedTitle")
        txtFeedLinkHref.Text = stringManager.GetString("strFeedLink")
        txtFeedModified.Text = "08/01/2006"
        txtFeedId.Text = stringManager.GetString("strFeedLink")
        txtFeedAuthorName.Text = stringManager.GetString("strAuthor")

        txtEntryTitle.Text = stringManager.GetString("strEntryTitle")
        txtEntryLinkHref.Text = "http://www.feedtools.example/Products/Atom_Library/Features.aspx"
        txtEntryModified.Text = "08/01/2006"
        txtEntryIssued.Text = "08/01/2006"
        txtEntryId.Text = stringManager.GetString("strFeedLink")
        txtEntrySummary.Text = stringManager.GetString("strContent")
    End Sub

#Region "Web Form Designer generated code"
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtFeedId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFeedLinkHref As System.Web.UI.WebControls.TextBox
    Protected WithEvents hlOpenXML As System.Web.UI.WebControls.HyperLink
    Protected WithEvents txtFeedAuthorName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCreatedBottom As System.Web.UI.WebControls.Label
    Protected WithEvents txtFeedModified As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEntryModify As System.Web.UI.WebControls.Label
    Protected WithEvents lblFeedModify As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' InitializeComponent is called before the base OnInit, which raises the Init event.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    '<remarks>
    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    '</remarks>
    Private Sub InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    ''' Item text doubles as the value. btnSave_Click compares against the exact string "Atom 0.3",
    ''' so renaming that item would send every save down the 1.0 path.
    ''' </summary>
    Private Sub fillVersions()
        ddlVersions.Items.Add("Atom 0.3")
        ddlVersions.Items.Add("Atom 1.0")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Any selection other than "Atom 0.3" produces a 1.0 feed.
        If ddlVersions.SelectedItem.Text = "Atom 0.3" Then
            saveAtom03()
        Else
            saveAtom10()
        End If
        ' After the postback this runs showVersion in the browser. It is registered whether the
        ' save succeeded or not.
        RegisterStartupScript("Start", "<script language=JavaScript>showVersion();</script>")
    End Sub

    Private Sub saveAtom03()
        ' All feed building is inside one Try, so a parse or license failure partway through
        ' leaves no new feed in session.
        Try
            ' WARNING!!!! YOU MUST CALL LOADLICENSE PRIOR TO CREATING ANY WEB STUFF. FAILURE TO DO SO WILL CAUSE AN EXCEPTION
            License.LoadLicense()

            Dim feedLink As AtomLink
            Dim entryLink As AtomLink
            Dim AtomObject As AtomEntry03
            ' The 0.3 feed carries a single Author and a Modified date. Only the entry's title,
            ' link, modified and issued values are read; the entry id and summary boxes are not
            ' used on this path.
            Dim newAtomFeed As AtomFeed03 = New AtomFeed03()

            AtomObject = New AtomEntry03()
            Dim feedTitle As AtomContentConstruct = New AtomContentConstruct("title", txtFeedTitle.Text)

            '<feed>
            newAtomFeed.Title = feedTitle
            feedLink = New AtomLink()
            If Not (txtFeedLinkHref.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtFeedLinkHref.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtFeedLinkHref.Text = "http://" + txtFeedLinkHref.Text
            End If
            feedLink.HRef = New FeedUri(txtFeedLinkHref.Text)
            newAtomFeed.Links.Add(feedLink)
            If Not (txtFeedId.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtFeedId.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtFeedId.Text = "http://" + txtFeedId.Text
            End If
            newAtomFeed.Id = New FeedUri(txtFeedId.Text)
            Dim modConstruct As AtomDateConstruct = New AtomDateConstruct()
            ' The date is parsed with the server's current culture. The same text can mean
            ' different days under month-first and day-first cultures, and text that cannot be
            ' parsed throws a FormatException, which the general Catch handles.
            modConstruct.DateTime = Convert.ToDateTime(txtFeedModified.Text, System.Globalization.CultureInfo.CurrentCulture)
            newAtomFeed.Modified = modConstruct
            Dim atomAuthor As AtomPersonConstruct = New AtomPersonConstruct()
            atomAuthor.Name = txtFeedAuthorName.Text
            newAtomFeed.Author = atomAuthor

            ' The entry title is built with the element name "title", the same way as the feed
            ' title.
            Dim ContentElement As AtomContentConstruct = New AtomContentConstruct("title", txtEntryTitle.Text)
            AtomObject.Title = ContentElement
            entryLink = New AtomLink()
            If Not (txtEntryLinkHref.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtEntryLinkHref.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtEntryLinkHref.Text = "http://" + txtEntryLinkHref.Text
            End If
            entryLink.HRef = New FeedUri(txtEntryLinkHref.Text)

            AtomObject.Links.Add(entryLink)
            Dim dtConstruct As AtomDateConstruct = New AtomDateConstruct()
            dtConstruct.DateTime = Convert.ToDateTime(txtEntryModified.Text, System.Globalization.CultureInfo.CurrentCulture)
            AtomObject.Modified = dtConstruct
            ' The issued date is passed through the constructor with the element name "issued",
            ' whereas Modified above uses the parameterless constructor.
            Dim edtConstruct As AtomDateConstruct = New AtomDateConstruct("issued", Convert.ToDateTime(txtEntryIssued.Text, System.Globalization.CultureInfo.CurrentCulture))
            AtomObject.Issued = edtConstruct

            ' The entry is added only after all its fields are set, so a thrown parse leaves the
            ' feed without a half-built entry. The feed itself is discarded in that case anyway.
            newAtomFeed.Entries.Add(AtomObject)

            ' Session.Add replaces any feed stored under the same key by an earlier save.
            Session.Add("AtomFeed", newAtomFeed)
            lblCreated.Text = stringManager.GetString("strCreated")
            lblCreatedBottom.Text = stringManager.GetString("strCreated")
            hlOpenXML.Text = stringManager.GetString("strClick")
            hlOpenXMLtop.Text = stringManager.GetString("strClick")

            ' Both the top and bottom links open AtomShowFeed.aspx in a new window and carry no
            ' query string. The feed reaches that page only through the session entry above.
            hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx"

            hlOpenXML.Target = "_blank"
            hlOpenXMLtop.Target = "_blank"

            ' Message and error controls are reset to the "strBlank" resource so that text from an
            ' earlier failed save does not remain.
            lblMsg.Text = stringManager.GetString("strBlank")
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")
        Catch ex As InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            ' The stored feed is removed, so the view link cannot show a feed from an earlier
            ' successful save.
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message

        Catch ex As InvalidLicenseInfoException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message

        Catch ex As Exception
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strErrorCreating")
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' The 1.0 feed uses Updated instead of Modified and an Authors collection instead of a single
    ''' Author. Unlike the 0.3 path, the entry also gets an Id and a Summary.
    ''' </summary>
    Private Sub saveAtom10()
        Try
            ' WARNING!!!! YOU MUST CALL LOADLICENSE PRIOR TO CREATING ANY WEB STUFF. FAILURE TO DO SO WILL CAUSE AN EXCEPTION
            License.LoadLicense()

            Dim feedLink As AtomLink
            Dim entryLink As AtomLink
            Dim AtomObject As AtomEntry10
            Dim newAtomFeed As AtomFeed10 = New AtomFeed10()
            AtomObject = New AtomEntry10()
            Dim feedTitle As AtomContentConstruct = New AtomContentConstruct("title", txtFeedTitle.Text)
            newAtomFeed.Title = feedTitle
            feedLink = New AtomLink()
            If Not (txtFeedLinkHref.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtFeedLinkHref.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtFeedLinkHref.Text = "http://" + txtFeedLinkHref.Text
            End If
            feedLink.HRef = New FeedUri(txtFeedLinkHref.Text)
            newAtomFeed.Links.Add(feedLink)
            If Not (txtFeedId.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtFeedId.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtFeedId.Text = "http://" + txtFeedId.Text
            End If
            newAtomFeed.Id = New FeedUri(txtFeedId.Text)
            ' The element name "updated" is passed in the constructor. Parsing follows the same
            ' culture rules as the 0.3 path.
            Dim updateDate As AtomDateConstruct = New AtomDateConstruct("updated", Convert.ToDateTime(txtFeedModified.Text, System.Globalization.CultureInfo.CurrentCulture))
            newAtomFeed.Updated = updateDate
            Dim atomAuthor As AtomPersonConstruct = New AtomPersonConstruct()
            atomAuthor.Name = txtFeedAuthorName.Text
            ' Authors is a collection, so the one author from the form is added rather than
            ' assigned.
            newAtomFeed.Authors.Add(atomAuthor)
            Dim ContentElement As AtomContentConstruct = New AtomContentConstruct("title", txtEntryTitle.Text)
            AtomObject.Title = ContentElement
            entryLink = New AtomLink()
            If Not (txtEntryLinkHref.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtEntryLinkHref.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtEntryLinkHref.Text = "http://" + txtEntryLinkHref.Text
            End If
            entryLink.HRef = New FeedUri(txtEntryLinkHref.Text)
            AtomObject.Links.Add(entryLink)
            Dim dtConstruct As AtomDateConstruct = New AtomDateConstruct("updated", Convert.ToDateTime(txtEntryModified.Text, System.Globalization.CultureInfo.CurrentCulture))
            AtomObject.Updated = dtConstruct
            If Not (txtEntryId.Text.ToUpper.StartsWith("http://".ToUpper) OrElse txtEntryId.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtEntryId.Text = "http://" + txtEntryId.Text
            End If
            AtomObject.Id = New FeedUri(txtEntryId.Text)
            ' The summary text goes into a content construct named "summary", taken unchanged from
            ' the text box.
            Dim summaryConstruct As AtomContentConstruct = New AtomContentConstruct("summary", txtEntrySummary.Text)
            AtomObject.Summary = summaryConstruct
            newAtomFeed.Entries.Add(AtomObject)
            ' This replaces any earlier feed in session, including one built by the 0.3 path.
            Session.Add("AtomFeed", newAtomFeed)
            lblCreated.Text = stringManager.GetString("strCreated")
            lblCreatedBottom.Text = stringManager.GetString("strCreated")
            hlOpenXML.Text = stringManager.GetString("strClick")
            hlOpenXMLtop.Text = stringManager.GetString("strClick")

            hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx"

            hlOpenXML.Target = "_blank"
            hlOpenXMLtop.Target = "_blank"

            lblMsg.Text = stringManager.GetString("strBlank")
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")

        Catch ex As InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message

        Catch ex As InvalidLicenseInfoException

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

End Class
