Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Resources
Imports System.Globalization

Imports Web20Tools
Imports Web20Tools.Feed.Atom


''' <summary>
''' Code-behind page for reading a protected Atom feed. The user either picks a preset address or
''' types one with optional credentials, and the page loads the feed. The feed-level fields and the
''' first entry's fields then appear as element/attribute/value rows in two DataGrids. Any load or
''' license failure hides the grids and shows a message with a link to view the error.
''' </summary>
Public Class AtomProtected
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Server controls from the page markup. rdSelectUrl and rdEnterUrl choose between the preset
    ''' list in ddlUrl and the free-text address in txtUrl. dgAtomFeed shows the feed rows and
    ''' dgEntry shows the entry rows.
    ''' </summary>
    Protected WithEvents Form1 As HtmlControls.HtmlForm
    Protected WithEvents rdSelectUrl As RadioButton
    Protected WithEvents ddlUrl As DropDownList
    Protected WithEvents lblDisableUser As Label
    Protected WithEvents txtDisableUser As TextBox
    Protected WithEvents lblDisablePass As Label
    Protected WithEvents txtDisablePass As TextBox
    Protected WithEvents rdEnterUrl As RadioButton
    Protected WithEvents txtUrl As TextBox
    Protected WithEvents lblUserName As Label
    Protected WithEvents txtUserName As TextBox
    Protected WithEvents lblPassword As Label
    Protected WithEvents txtPassword As TextBox
    Protected WithEvents btnLoad As Button
    Protected WithEvents lblMsg As Label
    Protected WithEvents lblFeed As Label
    Protected WithEvents dgAtomFeed As DataGrid
    Protected WithEvents lblEntry As Label
    Protected WithEvents dgEntry As DataGrid

    ''' <summary>
    ''' InitializeComponent must run before the base OnInit so designer wiring exists before the
    ''' Init event fires.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

#End Region

#Region "Declarations"


    ''' <summary>
    ''' hlViewError and lblError together form the client-side error viewer. The link is only given
    ''' text and a "#" target when a load fails.
    ''' </summary>
    Protected hlViewError As HyperLink
    Protected lblError As Label
    Protected feed03 As AtomFeed03
    ''' <summary>
    ''' The three column fields are created by DisplayFeed03/DisplayFeed10 and used by insertDataRow
    ''' as row indexers. They must be set before any row is inserted.
    ''' </summary>
    Private colAttribute As DataColumn
    Private colValue As DataColumn
    Private colTag As DataColumn
    ''' <summary>
    ''' Scratch row reused by insertDataRow. It is reassigned on every call, so it holds no meaning
    ''' between calls.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Shared table that DisplayFeed03/DisplayFeed10 create anew. DisplayEntry03/DisplayEntry10
    ''' clear and refill it, so the entry methods only work after a feed method has built the
    ''' columns.
    ''' </summary>
    Private dtAtomFeeds As DataTable
    ''' <summary>
    ''' Every user-facing text on the page is looked up by key from this manager, including the
    ''' blank string used to reset controls.
    ''' </summary>
    Private stringManager As ResourceManager
#End Region

#Region "Page Events"

    Sub New()
        MyBase.New()
        ' Loads the "Samples.SamplesResource" resources embedded in the assembly running this
        ' page.
        stringManager = New ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly())
    End Sub

    ''' <summary>
    ''' Setup runs on the first request only, so postbacks keep the user's selection and the grids
    ''' restored from view state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            fillURLs()
            rdSelectUrl.Checked = True
            lblFeed.Text = String.Empty
            lblEntry.Text = String.Empty
            ' Both radio buttons call the same client-side script, which toggles the list and
            ' text-box inputs without a postback.
            rdSelectUrl.Attributes.Add("OnClick", "return EnableDisableURLControls();")
            rdEnterUrl.Attributes.Add("OnClick", "return EnableDisableURLControls();")
            ' The error link runs a client-side script, and its return value can cancel the
            ' default navigation to "#".
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
        End If
    End Sub

#End Region

#Region "DISPLAY FEED,ENTRY"

    ''' <summary>
    ''' Loads the chosen feed, picks the display methods by Atom version, and binds both grids.
    ''' Every exception is turned into on-page messages instead of an error page.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        Dim loadedFeed As AtomFeed = Nothing
        Try
            ' The license is loaded before any feed request. The license-specific catch blocks
            ' below handle the failures it raises.
            License.LoadLicense()
            If rdSelectUrl.Checked Then
                ' The preset list always uses the fixed credentials given here, never the user
                ' name and password text boxes.
                loadedFeed = AtomFeed.Load(ddlUrl.SelectedValue, "feedreader", "<password>")
                ddlUrl.Enabled = True
                txtUrl.Enabled = False
                ' The free-text box is reset to the resource's default prefix text so it is ready
                ' if the user switches modes.
                txtUrl.Text = stringManager.GetString("strHttp")
            Else
                If Not txtUrl.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtUrl.Text.ToUpper.StartsWith("https://".ToUpper) Then
                    txtUrl.Text = "http://" & txtUrl.Text
                End If
                If rdEnterUrl.Checked Then
                    ' Credentials are sent only when both fields are non-empty. If either is
                    ' blank, the feed is requested anonymously.
                    If txtUserName.Text.Length = 0 OrElse txtPassword.Text.Length = 0 Then
                        loadedFeed = AtomFeed.Load(txtUrl.Text)
                    Else
                        loadedFeed = AtomFeed.Load(txtUrl.Text, txtUserName.Text, txtPassword.Text)
                    End If
                    ddlUrl.Enabled = False
                    txtUrl.Enabled = True
                End If
            End If

            'determine what version of feed we are displaying
            Select Case loadedFeed.Version
                Case AtomVersion.Atom03
                    dgAtomFeed.DataSource = DisplayFeed03(CType(loadedFeed, AtomFeed03))
                    dgAtomFeed.DataBind()
                    ' Must come after dgAtomFeed.DataBind. DisplayEntry03 clears and refills the
                    ' same dtAtomFeeds table, and the feed grid has already built its rows from it
                    ' by then.
                    dgEntry.DataSource = DisplayEntry03(CType(loadedFeed, AtomFeed03))
                    dgEntry.DataBind()
                Case AtomVersion.Atom10
                    dgAtomFeed.DataSource = DisplayFeed10(CType(loadedFeed, AtomFeed10))
                    dgAtomFeed.DataBind()
                    ' Same ordering rule as the 0.3 branch: the feed grid is bound before the
                    ' shared table is cleared for entries.
                    dgEntry.DataSource = DisplayEntry10(CType(loadedFeed, AtomFeed10))
                    dgEntry.DataBind()
            End Select

            lblFeed.Text = stringManager.GetString("strFeedGridTitle")
            lblEntry.Text = stringManager.GetString("strEntryGridTitle")

            dgAtomFeed.Visible = True
            dgEntry.Visible = True

            ' Resets the message and error controls to the resource blank text, so nothing left
            ' from an earlier failed postback stays on screen.
            lblMsg.Text = stringManager.GetString("strBlank")

            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")

            ' Writes a script into the response that sends the browser to the "#bm" anchor once
            ' the results have loaded.
            Response.Write("<script language=javascript>window.navigate('#bm');</script>")
        Catch ex As AtomReaderException
            ' A reader exception whose message equals the resource's unlicensed text is shown as
            ' the friendly license message. Any other reader message is shown HTML-encoded.
            If ex.Message = stringManager.GetString("strUnlicensed") Then
                lblMsg.Text = stringManager.GetString("strLicenseException")
            Else
                lblMsg.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
            End If
            ' Every catch block resets the same way: it blanks the grid titles and hides both
            ' grids. The view-error link then points to "#" so its click runs the client script
            ' that reveals lblError.
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")

            dgAtomFeed.Visible = False
            dgEntry.Visible = False

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            lblMsg.Text = stringManager.GetString("strLicenseException")
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")

            dgAtomFeed.Visible = False
            dgEntry.Visible = False

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseInfoException
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")

            dgAtomFeed.Visible = False
            dgEntry.Visible = False

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        Catch ex As Exception
            lblMsg.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")

            dgAtomFeed.Visible = False
            dgEntry.Visible = False
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

#End Region

#Region "DISPLAY FEED"

    'display atom 0.3 feed
    Public Function DisplayFeed03(ByVal feed03 As AtomFeed03) As DataTable

        ' Builds a fresh three-column table and reassigns the shared column fields, so
        ' insertDataRow writes into this table from now on.
        dtAtomFeeds = New DataTable
        dtAtomFeeds.Locale = CultureInfo.InvariantCulture

        ' The column names carry bold markup, and that markup becomes the grid's header text.
        colTag = New DataColumn("<b>Elements</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colTag)
        colAttribute = New DataColumn("<b>Attributes</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colAttribute)
        colValue = New DataColumn("<b>Value</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colValue)

        ' Version and default namespace are fixed rows for 0.3. The element column stays empty to
        ' mark them as attributes of the feed root.
        insertDataRow("", "Version", "Atom 0.3")
        insertDataRow("", "xmlns", "http://purl.org/atom/ns#")
        ' Only one extra namespace row is shown. The feed's first additional element is used if it
        ' has one; otherwise the search stops at the first entry that has additional elements, and
        ' no row is added if its namespace URI is empty.
        If feed03.AdditionalElements.Count > 0 Then
            insertDataRow("", "xmlns " & feed03.AdditionalElements(0).NamespacePrefix, XMLEncoding(feed03.AdditionalElements(0).NamespaceUri.AbsoluteUri))
        Else
            For Each entry As AtomEntry03 In feed03.Entries
                If entry.AdditionalElements.Count > 0 Then
                    If entry.AdditionalElements(0).NamespaceUri.AbsoluteUri.Length = 0 Then
                        Exit For
                    End If
                    insertDataRow("", "xmlns " & entry.AdditionalElements(0).NamespacePrefix, XMLEncoding(entry.AdditionalElements(0).NamespaceUri.AbsoluteUri))
                    Exit For
                End If
            Next
        End If

        ' Language, title mode and title type rows appear only when they differ from the library
        ' defaults, so the table lists just the explicitly set values.
        If feed03.XmlLang <> DefaultValues.Language Then
            insertDataRow("", "Xml Language", Utility.ParseLanguage(feed03.XmlLang))
        End If
        If feed03.Title.Content.Length <> 0 Then
            insertDataRow("Title", "", XMLEncoding(feed03.Title.Content))
        End If
        If feed03.Title.Mode <> DefaultValues.Mode Then
            insertDataRow("", "Mode", feed03.Title.Mode.ToString())
        End If
        If feed03.Title.Type <> DefaultValues.MediaType Then
            insertDataRow("", "Type", Utility.ParseMediaType(feed03.Title.Type))
        End If
        ' Each link gets an empty "Link" element row followed by its attribute rows. Rel and Type
        ' are always listed, and Href and Title only when present.
        For Each feedlink As AtomLink In feed03.Links
            insertDataRow("Link", "", "")
            insertDataRow("", "Rel", Utility.ParseRelationship(feedlink.Rel))
            insertDataRow("", "Type", Utility.ParseMediaType(feedlink.Type))
            ' IsNot compares object identity, so only the exact DefaultValues.FeedUri instance
            ' counts as "no href".
            If feedlink.HRef IsNot DefaultValues.FeedUri Then
                insertDataRow("", "Href", XMLEncoding(feedlink.HRef.AbsoluteUri))
            End If
            If feedlink.Title.Length <> 0 Then
                insertDataRow("", "Title", XMLEncoding(feedlink.Title))
            End If
        Next
        ' Atom 0.3 has a single author, so there is one Author block at most, while contributors
        ' are looped.
        If feed03.Author IsNot Nothing Then
            insertDataRow("Author", "", "")
            If feed03.Author.Name.Length <> 0 Then
                insertDataRow("", "Name", XMLEncoding(feed03.Author.Name))
            End If
            If feed03.Author.Url IsNot DefaultValues.FeedUri Then
                insertDataRow("", "Url", XMLEncoding(feed03.Author.Url.AbsoluteUri))
            End If
            If feed03.Author.Email.Length <> 0 Then
                insertDataRow("", "Email", XMLEncoding(feed03.Author.Email))
            End If
        End If

        If feed03.Contributors IsNot Nothing Then
            For Each fcontributor As AtomPersonConstruct In feed03.Contributors
                insertDataRow("Contributor", "", "")
                If fcontributor.Name.Length <> 0 Then
                    insertDataRow("", "Name", XMLEncoding(fcontributor.Name))
                End If
                If fcontributor.Url IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Url", XMLEncoding(fcontributor.Url.AbsoluteUri))
                End If
                If fcontributor.Email.Length <> 0 Then
                    insertDataRow("", "Email", XMLEncoding(fcontributor.Email))
                End If
            Next
        End If

        If feed03.Id IsNot DefaultValues.FeedUri Then
            insertDataRow("Id", "", XMLEncoding(feed03.Id.AbsoluteUri))
        End If

        If feed03.Copyright IsNot Nothing Then
            If feed03.Copyright.Content.Length <> 0 Then
                insertDataRow("Copyright", "", XMLEncoding(feed03.Copyright.Content))
            End If
            If feed03.Copyright.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", feed03.Copyright.Mode.ToString())
            End If
        End If

        ' Unlike the other text constructs, the Info content row is added even when the content is
        ' empty, as long as Info exists.
        If feed03.Info IsNot Nothing Then
            insertDataRow("Info", "", XMLEncoding(feed03.Info.Content))
            If feed03.Info.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", feed03.Info.Mode.ToString())
            End If
            If feed03.Info.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(feed03.Info.Type))
            End If
        End If

        ' Dates go through ParseDate, so they show a sortable date-time with either "Z" or a
        ' signed offset.
        If feed03.Modified IsNot Nothing Then
            insertDataRow("Modified", "", ParseDate(feed03.Modified))
        End If

        If feed03.Tagline IsNot Nothing Then
            If feed03.Tagline.Content.Length <> 0 Then
                insertDataRow("TagLine", "", XMLEncoding(feed03.Tagline.Content))
            End If
            If feed03.Tagline.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", feed03.Tagline.Mode.ToString())
            End If
            If feed03.Tagline.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(feed03.Tagline.Type))
            End If
        End If
        Return dtAtomFeeds

    End Function

    'display atom 1.0 feed
    Public Function DisplayFeed10(ByVal feed10 As AtomFeed10) As DataTable

        ' Same column layout as DisplayFeed03, so both grids share the same styling handlers and
        ' the entry methods can reuse the table.
        dtAtomFeeds = New DataTable
        dtAtomFeeds.Locale = CultureInfo.InvariantCulture

        colTag = New DataColumn("<b>Elements</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colTag)
        colAttribute = New DataColumn("<b>Attributes</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colAttribute)
        colValue = New DataColumn("<b>Value</b>", System.Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colValue)

        insertDataRow("", "Version", "Atom 1.0")
        insertDataRow("", "xmlns", "http://www.w3.org/2005/Atom")
        If feed10.XmlLang <> DefaultValues.Language Then
            insertDataRow("", "Xml Language", Utility.ParseLanguage(feed10.XmlLang))
        End If
        If feed10.AdditionalElements.Count > 0 Then
            insertDataRow("", "xmlns " & feed10.AdditionalElements(0).NamespacePrefix, XMLEncoding(feed10.AdditionalElements(0).NamespaceUri.AbsoluteUri))
        Else
            For Each entry As AtomEntry10 In feed10.Entries
                If entry.AdditionalElements.Count > 0 Then
                    If entry.AdditionalElements(0).NamespaceUri.AbsoluteUri.Length = 0 Then
                        Exit For
                    End If
                    insertDataRow("", "xmlns:" & entry.AdditionalElements(0).NamespacePrefix, XMLEncoding(entry.AdditionalElements(0).NamespaceUri.AbsoluteUri))
                    Exit For
                End If
            Next
        End If

        If feed10.Title.Content.Length <> 0 Then
            insertDataRow("Title", "", XMLEncoding(feed10.Title.Content))
        End If
        If feed10.Title.Type <> DefaultValues.MediaType Then
            insertDataRow("", "Type", Utility.ParseMediaType(feed10.Title.Type))
        End If
        If feed10.Title.Mode <> DefaultValues.Mode Then
            insertDataRow("", "Mode", feed10.Title.Mode.ToString())
        End If
        ' Each category lists Term, Label and Scheme without checking for empty values. This
        ' differs from the entry-level category block, which skips empty ones.
        If feed10.Categories IsNot Nothing Then
            For Each fcategory As AtomCategoryConstruct In feed10.Categories
                insertDataRow("Category", "", "")
                insertDataRow("", "Term", XMLEncoding(fcategory.Term))
                insertDataRow("", "Label", XMLEncoding(fcategory.Label))
                insertDataRow("", "Scheme", XMLEncoding(fcategory.Scheme.AbsoluteUri))
            Next
        End If
        If feed10.Links IsNot Nothing Then
            For Each feedlink As AtomLink In feed10.Links
                insertDataRow("Link", "", "")
                insertDataRow("", "Rel", Utility.ParseRelationship(feedlink.Rel))
                insertDataRow("", "Type", Utility.ParseMediaType(feedlink.Type))
                If feedlink.HRef IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Href", XMLEncoding(feedlink.HRef.AbsoluteUri))
                End If
                If feedlink.HrefLang <> DefaultValues.Language Then
                    insertDataRow("", "HrefLang", Utility.ParseLanguage(feedlink.HrefLang))
                End If
                ' A link length of -1 is treated as unset, so only explicitly given lengths
                ' produce a row.
                If feedlink.Length <> -1 Then
                    insertDataRow("", "Length", feedlink.Length.ToString)
                End If
                If feedlink.Title.Length <> 0 Then
                    insertDataRow("", "Title", XMLEncoding(feedlink.Title))
                End If
            Next
        End If
        ' Atom 1.0 allows several authors, so authors are looped here, unlike the single Author
        ' block in the 0.3 display.
        If feed10.Authors IsNot Nothing Then
            For Each fauthor As AtomPersonConstruct In feed10.Authors
                insertDataRow("Author", "", "")
                If fauthor.Name.Length <> 0 Then
                    insertDataRow("", "Name", XMLEncoding(fauthor.Name))
                End If
                If fauthor.Uri IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Uri", XMLEncoding(fauthor.Uri.AbsoluteUri))
                End If
                If fauthor.Email.Length >= 45 Then
                    insertDataRow("", "Email", XMLEncoding(fauthor.Email))
                ElseIf fauthor.Email.Length <> 0 Then
                    insertDataRow("", "Email", XMLEncoding(fauthor.Email))
                End If
            Next
        End If
        If feed10.Contributors IsNot Nothing Then
            For Each fcontributor As AtomPersonConstruct In feed10.Contributors
                insertDataRow("Contributor", "", "")
                If fcontributor.Name.Length <> 0 Then
                    insertDataRow("", "Name", XMLEncoding(fcontributor.Name))
                End If
                If fcontributor.Uri IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Uri", XMLEncoding(fcontributor.Uri.AbsoluteUri))
                End If
                If fcontributor.Email.Length <> 0 Then
                    insertDataRow("", "Email", XMLEncoding(fcontributor.Email))
                End If
            Next
        End If
        If feed10.Id IsNot DefaultValues.FeedUri Then
            insertDataRow("Id", "", XMLEncoding(feed10.Id.AbsoluteUri))
        End If
        ' Icon and Logo need both a non-null object and non-empty content before a row is added.
        If feed10.Icon IsNot Nothing AndAlso feed10.Icon.Content.Length <> 0 Then
            insertDataRow("Icon", "", XMLEncoding(feed10.Icon.Content))
        End If
        If feed10.Logo IsNot Nothing AndAlso feed10.Logo.Content.Length <> 0 Then
            insertDataRow("Logo", "", XMLEncoding(feed10.Logo.Content))
        End If
        If feed10.Rights IsNot Nothing Then
            If feed10.Rights.Content.Length <> 0 Then
                insertDataRow("Rights", "", XMLEncoding(feed10.Rights.Content))
            End If
            If feed10.Rights.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", feed10.Rights.Mode.ToString())
            End If
            If feed10.Rights.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(feed10.Rights.Type))
            End If
        End If
        If feed10.Updated IsNot Nothing Then
            insertDataRow("Updated", "", ParseDate(feed10.Updated))
        End If
        If feed10.Subtitle IsNot Nothing Then
            If feed10.Subtitle.Content.Length <> 0 Then
                insertDataRow("SubTitle", "", XMLEncoding(feed10.Subtitle.Content))
            End If
            If feed10.Subtitle.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", feed10.Subtitle.Mode.ToString())
            End If
            If feed10.Subtitle.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(feed10.Subtitle.Type))
            End If
        End If

        Return dtAtomFeeds

    End Function

#End Region

#Region "DISPLAY ENTRY"

    'display 0.3 feed entry
    Private Function DisplayEntry03(ByVal feed03 As AtomFeed03) As DataTable

        ' Clear removes only the rows. The columns built by the preceding DisplayFeed03 call are
        ' kept and reused for the entry grid.
        dtAtomFeeds.Clear()
        ' The Exit For at the end of the body means only the first entry is shown. A feed with no
        ' entries returns an empty table.
        For Each entry As AtomEntry03 In feed03.Entries
            If entry.Title.Content.Length <> 0 Then
                insertDataRow("Title", "", XMLEncoding(entry.Title.Content))
            End If
            If entry.Title.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", entry.Title.Mode.ToString())
            End If
            If entry.Title.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type))
            End If
            If entry.Links IsNot Nothing Then
                For Each entrylink As AtomLink In entry.Links
                    insertDataRow("Link", "", "")
                    insertDataRow("", "Rel", Utility.ParseRelationship(entrylink.Rel))
                    insertDataRow("", "Type", Utility.ParseMediaType(entrylink.Type))
                    If entrylink.HRef IsNot DefaultValues.FeedUri Then
                        insertDataRow("", "Href", XMLEncoding(entrylink.HRef.AbsoluteUri))
                    End If
                    If entrylink.Title.Length <> 0 Then
                        insertDataRow("", "Title", XMLEncoding(entrylink.Title))
                    End If
                Next
            End If
            If entry.Author IsNot Nothing Then
                insertDataRow("Author", "", "")
                If entry.Author.Name.Length <> 0 Then
                    insertDataRow("", "Name", XMLEncoding(entry.Author.Name))
                End If
                ' The presence check reads Author.Uri, while the row shows Author.Url.
                If entry.Author.Uri IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Url", XMLEncoding(entry.Author.Url.AbsoluteUri))
                End If
                If entry.Author.Email.Length <> 0 Then
                    insertDataRow("", "Email", XMLEncoding(entry.Author.Email))
                End If
            End If
            If entry.Contributors IsNot Nothing Then
                For Each fcontributor As AtomPersonConstruct In entry.Contributors
                    insertDataRow("Contribute", "", "")
                    If fcontributor.Name.Length <> 0 Then
                        insertDataRow("", "Name", XMLEncoding(fcontributor.Name))
                    End If
                    If fcontributor.Url IsNot DefaultValues.FeedUri Then
                        insertDataRow("", "Url", XMLEncoding(fcontributor.Url.AbsoluteUri))
                    End If
                    If fcontributor.Email.Length <> 0 Then
                        insertDataRow("", "Email", XMLEncoding(fcontributor.Email))
                    End If
                Next
            End If
            ' The Id is shown only if it is not the default instance and its absolute URI is
            ' non-empty.
            If entry.Id IsNot DefaultValues.FeedUri AndAlso entry.Id.AbsoluteUri.Length <> 0 Then
                insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri))
            End If
            If entry.Modified IsNot Nothing Then
                insertDataRow("Modified", "", ParseDate(entry.Modified))
            End If
            If entry.Issued IsNot Nothing Then
                insertDataRow("Issued", "", ParseDate(entry.Issued))
            End If
            If entry.Created IsNot Nothing Then
                insertDataRow("Created", "", ParseDate(entry.Created))
            End If
            ' Summary mode and type rows are added even when the summary content is empty, as long
            ' as the Summary object exists.
            If entry.Summary IsNot Nothing Then
                If entry.Summary.Content.Length <> 0 Then
                    insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content))
                End If
                If entry.Summary.Type <> DefaultValues.MediaType Then
                    insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type))
                End If
                If entry.Summary.Mode <> DefaultValues.Mode Then
                    insertDataRow("", "Mode", entry.Summary.Mode.ToString())
                End If
            End If
            ' A 0.3 entry may have several content parts, and each one gets its own Content row
            ' and attribute rows.
            If entry.Contents IsNot Nothing Then
                For Each fcontent As AtomContent In entry.Contents
                    insertDataRow("Content", "", XMLEncoding(fcontent.Content))
                    If fcontent.Type <> DefaultValues.MediaType Then
                        insertDataRow("", "Type", Utility.ParseMediaType(fcontent.Type))
                    End If
                    If fcontent.Mode <> DefaultValues.Mode Then
                        insertDataRow("", "Mode", fcontent.Mode.ToString())
                    End If
                Next
            End If
            ' Extension elements appear as attribute rows named "prefix:localname". Elements
            ' without a prefix or with empty content are skipped.
            If entry.AdditionalElements IsNot Nothing Then
                For Each fadditional As ScopedElement In entry.AdditionalElements
                    If fadditional.NamespacePrefix.Length <> 0 AndAlso fadditional.Content.Length <> 0 Then
                        insertDataRow("", XMLEncoding(fadditional.NamespacePrefix) & ":" & fadditional.LocalName, XMLEncoding(fadditional.Content))
                    End If
                Next
            End If
            ' Stops after the first entry, so the entry grid shows one entry only.
            Exit For
        Next
        Return dtAtomFeeds

    End Function

    'display 1.0 feed entry
    Private Function DisplayEntry10(ByVal feed10 As AtomFeed10) As DataTable

        ' Depends on DisplayFeed10 having run first to create dtAtomFeeds and its columns. Only
        ' the rows are cleared here.
        dtAtomFeeds.Clear()
        For Each entry As AtomEntry10 In feed10.Entries
            If entry.Title.Content.Length <> 0 Then
                insertDataRow("Title", "", XMLEncoding(entry.Title.Content))
            End If
            If entry.Title.Mode <> DefaultValues.Mode Then
                insertDataRow("", "Mode", entry.Title.Mode.ToString())
            End If
            If entry.Title.Type <> DefaultValues.MediaType Then
                insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type))
            End If
            ' Entry links are iterated without a null check, unlike the categories, authors and
            ' contributors below.
            For Each entrylink As AtomLink In entry.Links
                insertDataRow("Link", "", "")
                insertDataRow("", "Rel", Utility.ParseRelationship(entrylink.Rel))
                insertDataRow("", "Type", Utility.ParseMediaType(entrylink.Type))
                If entrylink.HRef IsNot DefaultValues.FeedUri Then
                    insertDataRow("", "Href", XMLEncoding(entrylink.HRef.AbsoluteUri))
                End If
                If entrylink.Title.Length <> 0 Then
                    insertDataRow("", "Title", XMLEncoding(entrylink.Title))
                End If
                If entrylink.Length <> -1 Then
                    insertDataRow("", "Length", entrylink.Length.ToString)
                End If
                If entrylink.HrefLang <> DefaultValues.Language Then
                    insertDataRow("", "Launguage", Utility.ParseLanguage(entrylink.HrefLang))
                End If
            Next
            If entry.Categories IsNot Nothing Then
                For Each fcategory As AtomCategoryConstruct In entry.Categories
                    insertDataRow("Category", "", "")
                    ' Category term and label skip XMLEncoding here, so any entity text in them is
                    ' shown as written. insertDataRow still HTML-encodes them.
                    If fcategory.Term.Length <> 0 Then
                        insertDataRow("", "Term", fcategory.Term)
                    End If
                    If fcategory.Scheme IsNot DefaultValues.FeedUri Then
                        insertDataRow("", "Scheme", XMLEncoding(fcategory.Scheme.AbsoluteUri))
                    End If
                    If fcategory.Label.Length <> 0 Then
                        insertDataRow("", "Label", fcategory.Label)
                    End If
                Next
            End If
            If entry.Authors IsNot Nothing Then
                For Each fauthor As AtomPersonConstruct In entry.Authors
                    insertDataRow("Author", "", "")
                    If fauthor.Name.Length <> 0 Then
                        insertDataRow("", "Name", XMLEncoding(fauthor.Name))
                    End If
                    If fauthor.Uri IsNot DefaultValues.FeedUri Then
                        insertDataRow("", "Uri", XMLEncoding(fauthor.Uri.AbsoluteUri))
                    End If
                    If fauthor.Email.Length <> 0 Then
                        insertDataRow("", "Email", XMLEncoding(fauthor.Email))
                    End If
                Next
            End If
            If entry.Contributors IsNot Nothing Then
                For Each fcontributor As AtomPersonConstruct In entry.Contributors
                    insertDataRow("Contribute", "", "")
                    If fcontributor.Name.Length <> 0 Then
                        insertDataRow("", "Name", fcontributor.Name)
                    End If
                    If fcontributor.Uri IsNot DefaultValues.FeedUri Then
                        insertDataRow("", "Url", XMLEncoding(fcontributor.Uri.AbsoluteUri))
                    End If
                    If fcontributor.Email.Length <> 0 Then
                        insertDataRow("", "Email", XMLEncoding(fcontributor.Email))
                    End If
                Next
            End If
            If entry.Updated IsNot Nothing Then
                insertDataRow("Updated", "", ParseDate(entry.Updated))
            End If
            If entry.Id IsNot DefaultValues.FeedUri AndAlso entry.Id.AbsoluteUri.Length <> 0 Then
                insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri))
            End If
            If entry.Published IsNot Nothing Then
                insertDataRow("Published", "", ParseDate(entry.Published))
            End If
            If entry.Summary IsNot Nothing Then
                ' The Summary row is added whenever Summary exists, even with empty content.
                insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content))
                If entry.Summary.Type <> DefaultValues.MediaType Then
                    insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type))
                End If
                If entry.Summary.Mode <> DefaultValues.Mode Then
                    insertDataRow("", "Mode", entry.Summary.Mode.ToString())
                End If
            End If
            ' Atom 1.0 entries have a single Content object, and its rows appear only when its
            ' text is non-empty.
            If entry.Content.Content.Length <> 0 Then
                insertDataRow("Content", "", XMLEncoding(entry.Content.Content))
                If entry.Content.Type <> DefaultValues.MediaType Then
                    insertDataRow("", "Type", Utility.ParseMediaType(entry.Content.Type))
                End If
                If entry.Content.Mode <> DefaultValues.Mode Then
                    insertDataRow("", "Mode", entry.Content.Mode.ToString())
                End If
            End If
            If entry.Rights IsNot Nothing AndAlso entry.Rights.Content.Length <> 0 Then
                insertDataRow("Rights", "", XMLEncoding(entry.Rights.Content))
            End If
            If entry.Source IsNot Nothing Then
                ' Each source gets a "Source" element row followed by attribute rows for its
                ' non-empty Id, Rights and Title, and its Updated date.
                For Each fsource As AtomSourceConstruct In entry.Source
                    ' SOURCES ELEMENTS AND ATTRIBUTES PRINT 
                    insertDataRow("Source", "", "")
                    If fsource.Id IsNot DefaultValues.FeedUri AndAlso fsource.Id.AbsoluteUri.Length <> 0 Then
                        insertDataRow("", "Id", XMLEncoding(fsource.Id.AbsoluteUri))
                    End If
                    If fsource.Rights.Length <> 0 Then
                        insertDataRow("", "Rights", fsource.Rights)
                    End If
                    If fsource.Title.Length <> 0 Then
                        insertDataRow("", "Title", XMLEncoding(fsource.Title))
                    End If
                    If fsource.Updated.DateTime.ToString IsNot Nothing Then
                        insertDataRow("", "Updated", ParseDate(fsource.Updated))
                    End If
                Next
            End If
            ' Each 1.0 extension element takes two rows. The first has the prefix in the element
            ' column and the local name in the value column; the second has the element's content
            ' alone in the element column.
            If entry.AdditionalElements IsNot Nothing Then
                For Each fadditional As ScopedElement In entry.AdditionalElements
                    If fadditional.NamespacePrefix.Length <> 0 Then
                        If fadditional.Content.Length > 45 Then
                            insertDataRow(XMLEncoding(fadditional.NamespacePrefix), "", fadditional.LocalName)
                            insertDataRow(XMLEncoding(fadditional.Content), "", "")
                        ElseIf fadditional.Content.Length <> 0 Then
                            insertDataRow(XMLEncoding(fadditional.NamespacePrefix), "", fadditional.LocalName)
                            insertDataRow(XMLEncoding(fadditional.Content), "", "")
                        End If
                    End If
                Next
            End If
            ' Only the first entry is rendered, the same as DisplayEntry03.
            Exit For
        Next
        Return dtAtomFeeds

    End Function

#End Region

#Region "Datagrid Events"

    ''' <summary>
    ''' Styles only data rows, skipping the header, footer and separators. Cell indexes 0 to 2 match
    ''' the three columns of dtAtomFeeds, with widths summing to 100 percent.
    ''' </summary>
    Private Sub dgAtomFeed_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgAtomFeed.ItemCreated
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(0).Width = Unit.Percentage(15)
            e.Item.Cells(0).BackColor = Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(15)
            e.Item.Cells(1).ForeColor = Color.Blue
            e.Item.Cells(2).Width = Unit.Percentage(70)
            e.Item.Cells(2).ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same styling as the feed grid, because the entry table has the same three-column layout.
    ''' </summary>
    Private Sub dgEntry_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgEntry.ItemCreated
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(0).Width = Unit.Percentage(15)
            e.Item.Cells(0).BackColor = Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(15)
            e.Item.Cells(1).ForeColor = Color.Blue
            e.Item.Cells(2).Width = Unit.Percentage(70)
            e.Item.Cells(2).ForeColor = Color.Red
        End If
    End Sub

#End Region

#Region "Formatting,Parsing"

    ''' <summary>
    ''' Formats an Atom date as the "s" sortable pattern followed by a zone suffix. An offset equal
    ''' to DefaultValues.UtcOffset gives "Z".
    ''' </summary>
    Private Function ParseDate(ByVal dtDate As AtomDateConstruct) As String
        Dim strDate As String
        Dim formatProvider As IFormatProvider = CultureInfo.CurrentCulture
        Dim strUtcOffset As String = String.Empty
        Dim strSign As String = String.Empty
        If TimeSpan.Compare(dtDate.UtcOffset, DefaultValues.UtcOffset) = 0 Then
            strUtcOffset = "Z"
        Else
            ' TimeSpan text ends in ":ss", so the last three characters are dropped. For example,
            ' "05:30:00" becomes "05:30" and gets a "+", while "-05:00:00" becomes "-05:00", which
            ' already carries its sign, so none is added.
            strUtcOffset = dtDate.UtcOffset.ToString.Substring(0, dtDate.UtcOffset.ToString.Length - 3)
            strSign = "+"
            If strUtcOffset.Substring(0, 1).Equals("-") Then
                strSign = String.Empty
            End If
        End If
        ' The "s" pattern gives a culture-independent year-month-dayThour:minute:second layout, so
        ' the current-culture provider does not change the date's shape.
        strDate = dtDate.DateTime.ToString("s", formatProvider)
        Return String.Format(formatProvider, "{0}{1}{2}", strDate, strSign, strUtcOffset)
    End Function

    ''' <summary>
    ''' Appends one row in call order, so the order of calls in the display methods sets the display
    ''' order. An empty tag marks the row as an attribute of the last element row.
    ''' </summary>
    Private Sub insertDataRow(ByVal strTag As String, ByVal strAttribute As String, ByVal strValue As String)
        dr = dtAtomFeeds.NewRow()
        ' Each field is HTML-encoded because the grid renders cell text as markup. After
        ' XMLEncoding has unescaped entities, this keeps feed content showing as literal text.
        dr(colTag) = System.Web.HttpUtility.HtmlEncode(strTag)
        dr(colAttribute) = System.Web.HttpUtility.HtmlEncode(strAttribute)
        dr(colValue) = System.Web.HttpUtility.HtmlEncode(strValue)
        dtAtomFeeds.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Fills the preset list with one entry whose display text and value are the same feed address.
    ''' </summary>
    Private Sub fillURLs()
        ddlUrl.Items.Add(New ListItem("http://test.samplefeeds.example/samples/atom/Protected/atom10.xml", "http://test.samplefeeds.example/samples/atom/Protected/atom10.xml"))
    End Sub

    ''' <summary>
    ''' Turns common XML entities back into characters, removes line breaks and trims the result.
    ''' </summary>
    Private Function XMLEncoding(ByVal stitle As String) As String
        Dim strBuilder As New System.Text.StringBuilder(stitle)
        ' "&amp;" is replaced last so only one level of escaping is undone. For example,
        ' "&amp;lt;" becomes "&lt;" rather than "<", because the "&lt;" step ran before the
        ' ampersand was restored.
        strBuilder.Replace("&apos;", "'").Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace(vbLf, "").Replace(vbCr, "").Replace("&amp;", "&")
        Return strBuilder.ToString.Trim
    End Function

#End Region

End Class
