Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Drawing
Imports Samples.Samples
Imports Web20Tools.Feed.Atom
Imports System.Globalization
Imports System.Resources

''' <summary>
''' Code-behind for a page that loads an Atom feed from a preset list or from a URL the user types.
''' It shows the feed-level elements in dgAtomFeed and the first entry in dgEntry. Each grid row has
''' three columns: element name, attribute name and value. The Display* methods build these rows
''' through insertDataRow. A failed load hides both grids and shows the error text.
''' </summary>
Public Class AtomLoad
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' These columns are rebuilt by each DisplayFeed call and then used by insertDataRow to address
    ''' cells. A DisplayFeed method must therefore run before any insertDataRow or DisplayEntry
    ''' call.
    ''' </summary>
    Dim colAttribute, colValue, colTag As DataColumn
    ''' <summary>
    ''' Scratch row that insertDataRow fills and appends. It holds nothing between calls.
    ''' </summary>
    Dim dr As DataRow
    Protected lnk As HtmlAnchor
    ''' <summary>
    ''' One table is shared by the feed and entry views. DisplayFeed03/10 create it, and
    ''' DisplayEntry03/10 clear its rows and refill it.
    ''' </summary>
    Dim dtAtomFeeds As DataTable
    ''' <summary>
    ''' Looks up the page's display strings by key from the "Samples.SamplesResource" resources
    ''' embedded in this assembly.
    ''' </summary>
    Dim stringManager As ResourceManager = New ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly)

    ''' <summary>
    ''' Setup runs only on the first GET. On postbacks the controls keep their state through view
    ''' state, so this block must not reset them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'If the page is first time loaded,
        If Not IsPostBack Then
            ' The dropdown is filled only here. Repeating it on postback would add duplicate
            ' items, since view state already restores the list.
            fillURLs()
            ' The page starts in "select from list" mode. The text box is disabled and shows the
            ' resource default prefix until the other radio button is chosen.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True

            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")

            ' Adding Attribute to radio buttons 
            rdSelectUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();")
            ' Both radio buttons call the same client script, which toggles which URL control is
            ' usable. A false return from an OnClick handler cancels the click's default action in
            ' the browser.
            rdEnterUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();")
            'To show dynamic message while viewing the error
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
            'Check the entered URL from the first click on.
            btnLoad.Attributes.Add("OnClick", "return checkURL();")
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent runs before the base OnInit, so the Load and Click handlers are attached
    ''' before the page raises those events.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
        ' The base call raises the Init event for any other subscribers after the handlers above
        ' are wired.
        MyBase.OnInit(e)
    End Sub

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    Private Sub InitializeComponent()
        AddHandler btnLoad.Click, AddressOf btnLoad_Click
        AddHandler dgAtomFeed.ItemCreated, AddressOf dgAtomFeed_ItemCreated
        AddHandler dgEntry.ItemCreated, AddressOf dgEntry_ItemCreated
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

    ''' <summary>
    ''' Loads the chosen feed and binds both grids on success. On failure, every catch branch puts
    ''' the form back into list mode, hides the grids and shows the HTML-encoded exception message
    ''' behind the "view error" link. More specific exception types are caught before the general
    ''' Exception.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Check that URL has to loaded.
        btnLoad.Attributes.Add("OnClick", "return checkURL();")
        Try
            ' The license check runs before any feed is fetched. A license problem surfaces as one
            ' of the license exceptions caught below, and no grid is rebound.
            License.LoadLicense()

            Dim myFeed As AtomFeed
            ' The radio button decides the source. List mode reads the dropdown's value. Typed
            ' mode reads the text box and keeps it enabled, so the user can edit and retry.
            If rdSelectUrl.Checked = True Then
                myFeed = AtomFeed.Load(ddlURL.SelectedValue)
                ddlURL.Enabled = True
                txtURL.Enabled = False
                txtURL.Text = stringManager.GetString("strHttp")
            Else
                If Not txtURL.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtURL.Text.ToUpper.StartsWith("https://".ToUpper) Then txtURL.Text = "http://" & txtURL.Text

                myFeed = AtomFeed.Load(txtURL.Text)
                txtURL.Enabled = True
                ddlURL.Enabled = False
            End If
            ' The version picks the matching pair of display methods, and myFeed is converted
            ' implicitly to the version-specific type. For any other version, neither grid is
            ' rebound, yet both are still made visible below. Each pair must run feed first, then
            ' entry, because the entry method clears the table that the feed method created.
            Select Case myFeed.Version
                Case AtomVersion.Atom03
                    dgAtomFeed.DataSource = DisplayFeed03(myFeed)
                    dgAtomFeed.DataBind()
                    dgEntry.DataSource = DisplayEntry03(myFeed)
                    dgEntry.DataBind()
                Case AtomVersion.Atom10
                    dgAtomFeed.DataSource = DisplayFeed10(myFeed)
                    dgAtomFeed.DataBind()
                    dgEntry.DataSource = DisplayEntry10(myFeed)
                    dgEntry.DataBind()
            End Select
            ' On success, the grid titles are set and any message or error link left by an earlier
            ' failed load is blanked.
            lblFeed.Text = stringManager.GetString("strFeedGridTitle")
            lblEntry.Text = stringManager.GetString("strEntryGridTitle")
            dgAtomFeed.Visible = True
            dgEntry.Visible = True
            lblMsg.Text = stringManager.GetString("strBlank")
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")
            ' Emits a client script that jumps the browser to the "bm" anchor, so the page scrolls
            ' to the results after the postback.
            Response.Write("<script language=javascript>window.navigate('#bm');</script>")
        Catch ex As AtomReaderException
            ' Failure resets the form to list mode whichever source was used, so a bad typed URL
            ' is replaced by the default prefix.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")

            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False

            ' The reader can report a licensing problem through a message equal to the
            ' "strUnlicensed" resource text. Only an exact match gets the license message; any
            ' other reader failure gets the generic reading error.
            If ex.Message = stringManager.GetString("strUnlicensed") Then
                lblMsg.Text = stringManager.GetString("strLicenseException")
            Else
                lblMsg.Text = stringManager.GetString("strErrorReading")

            End If
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")
            dgAtomFeed.Visible = False
            dgEntry.Visible = False
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = HttpUtility.HtmlEncode(ex.Message)

        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            ' Same reset as above, but this branch always shows the license-exception message.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strLicenseException")
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")
            dgAtomFeed.Visible = False
            dgEntry.Visible = False
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = HttpUtility.HtmlEncode(ex.Message)

        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseInfoException
            ' Same reset, with the message for invalid license information.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")
            dgAtomFeed.Visible = False
            dgEntry.Visible = False
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = HttpUtility.HtmlEncode(ex.Message)

        Catch ex As Exception
            ' Catch-all for any other failure, such as a network or parse error. It shows the
            ' generic reading error, with the raw message behind the error link.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strErrorReading")
            lblFeed.Text = stringManager.GetString("strBlank")
            lblEntry.Text = stringManager.GetString("strBlank")
            dgAtomFeed.Visible = False
            dgEntry.Visible = False
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = HttpUtility.HtmlEncode(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh three-column table describing the feed-level parts of an Atom 0.3 document.
    ''' Optional parts add rows only when present or different from the library defaults. Each group
    ''' starts with an element row such as "Link", followed by one row per attribute.
    ''' </summary>
    Function DisplayFeed03(ByVal feed03 As AtomFeed03) As DataTable
        dtAtomFeeds = New DataTable
        dtAtomFeeds.Locale = CultureInfo.InvariantCulture

        colTag = New DataColumn("<b>Elements</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colTag)

        colAttribute = New DataColumn("<b>Attributes</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colAttribute)

        colValue = New DataColumn("<b>Value</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colValue)

        ' The first two rows are fixed. They state the version and the Atom 0.3 namespace
        ' regardless of the feed's content.
        insertDataRow("", "Version", "Atom 0.3")

        insertDataRow("", "xmlns", "http://purl.org/atom/ns#")
        ' Display Default Namespace '
        If feed03.AdditionalElements.Count > 0 Then
            Dim additionalElement As ScopedElement
            ' Only the first feed-level extension element is used to report an extra namespace.
            ' Others sharing different namespaces are not listed.
            additionalElement = feed03.AdditionalElements.Item(0)
            insertDataRow("", "xmlns " & additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri))
        Else
            ' Get the namespace from the Entries if Elements are not added at feed level
            ' based on the assumptions that all the entries have the same element
        For Each entry As AtomEntry03 In feed03.Entries
            ' Used only when the feed itself has no extension elements. The first entry that has
            ' any supplies the namespace row, and only if its URI is non-empty.
            If entry.AdditionalElements.Count > 0 Then
                Dim additionalElement As ScopedElement
                additionalElement = entry.AdditionalElements.Item(0)
                If additionalElement.NamespaceUri.AbsoluteUri.Length Then
                    insertDataRow("", "xmlns " & additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri))
                End If
                ' The loop stops after the first entry with extension elements, even when that
                ' element's URI was empty and no row was added.
                Exit For
            End If
        Next
        End If

        ' Each part below is compared against the library defaults, so values equal to the default
        ' (here, language) add no row.
        If feed03.XmlLang <> DefaultValues.Language Then insertDataRow("", "Xml Language", Utility.ParseLanguage(feed03.XmlLang))

        ' A length used as a condition means "non-zero", so an empty title adds no row.
        If feed03.Title.Content.Length Then insertDataRow("Title", "", XMLEncoding(feed03.Title.Content))
        If feed03.Title.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed03.Title.Mode.ToString)
        If feed03.Title.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed03.Title.Type))

        ' Each link gets a heading row plus Rel and Type rows every time. Href and Title rows are
        ' added only when set.
        For Each link As AtomLink In feed03.Links
            insertDataRow("Link", "", "")
            insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel))
            insertDataRow("", "Type", Utility.ParseMediaType(link.Type))
            ' IsNot compares references. The row is skipped only when HRef holds the very
            ' DefaultValues.FeedUri object, not merely an equal URI.
            If link.HRef IsNot DefaultValues.FeedUri Then insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri))
            If link.Title.Length <> 0 Then insertDataRow("", "Title", XMLEncoding(link.Title))
        Next

        ' Atom 0.3 has a single author, so there is no loop. The person fields follow the same
        ' skip-when-empty or default rule as links.
        If feed03.Author IsNot Nothing Then
            insertDataRow("Author", "", "")
            If feed03.Author.Name.Length Then insertDataRow("", "Name", XMLEncoding(feed03.Author.Name))
            If feed03.Author.Url IsNot DefaultValues.FeedUri Then insertDataRow("", "Url", XMLEncoding(feed03.Author.Url.AbsoluteUri))
            If feed03.Author.Email.Length Then insertDataRow("", "Email", XMLEncoding(feed03.Author.Email))
        End If

        If feed03.Contributors IsNot Nothing Then
            For Each contributor As AtomPersonConstruct In feed03.Contributors
                insertDataRow("Contributor", "", "")
                If contributor.Name.Length Then insertDataRow("", "Name", XMLEncoding(contributor.Name))
                If contributor.Url IsNot DefaultValues.FeedUri Then insertDataRow("", "Url", XMLEncoding(contributor.Url.AbsoluteUri))
                If contributor.Email.Length Then insertDataRow("", "Email", XMLEncoding(contributor.Email))
            Next
        End If

        If feed03.Id IsNot DefaultValues.FeedUri Then insertDataRow("Id", "", XMLEncoding(feed03.Id.AbsoluteUri))
        If feed03.Copyright IsNot Nothing Then
            If feed03.Copyright.Content.Length Then insertDataRow("Copyright", "", XMLEncoding(feed03.Copyright.Content))
            If feed03.Copyright.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed03.Copyright.Mode.ToString)
        End If

        If feed03.Info IsNot Nothing Then
            insertDataRow("Info", "", XMLEncoding(feed03.Info.Content))
            If feed03.Info.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed03.Info.Mode.ToString)
            If feed03.Info.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed03.Info.Type))
        End If


        ' The date goes through ParseDate, which adds a "Z" or an offset suffix.
        If feed03.Modified IsNot Nothing Then insertDataRow("Modified", "", ParseDate(feed03.Modified))

        If feed03.Tagline IsNot Nothing Then
            If feed03.Tagline.Content.Length Then insertDataRow("TagLine", "", XMLEncoding(feed03.Tagline.Content))
            If feed03.Tagline.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed03.Tagline.Mode.ToString)
            If feed03.Tagline.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed03.Tagline.Type))
        End If
        ' The same table object is returned and then reused by DisplayEntry03.
        Return dtAtomFeeds
    End Function

    ''' <summary>
    ''' Atom 1.0 counterpart of DisplayFeed03. It creates a fresh table and adds 1.0-only parts:
    ''' categories, multiple authors, icon, logo, rights, updated and subtitle. Links here also
    ''' report HrefLang and Length.
    ''' </summary>
    Function DisplayFeed10(ByVal feed10 As AtomFeed10) As DataTable
        dtAtomFeeds = New DataTable
        dtAtomFeeds.Locale = CultureInfo.InvariantCulture

        colTag = New DataColumn("<b>Elements</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colTag)

        colAttribute = New DataColumn("<b>Attributes</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colAttribute)

        colValue = New DataColumn("<b>Value</b>", Type.GetType("System.String"))
        dtAtomFeeds.Columns.Add(colValue)

        insertDataRow("", "Version", "Atom 1.0")
        ' The namespace and language rows come before the extension-namespace row here, unlike the
        ' 0.3 layout.
        insertDataRow("", "xmlns", "http://www.w3.org/2005/Atom")
        If feed10.XmlLang <> DefaultValues.Language Then insertDataRow("", "Xml Language", Utility.ParseLanguage(feed10.XmlLang))

        ' The extension namespace lookup is the same as in DisplayFeed03. The feed's first
        ' extension element wins; otherwise the first entry that has any supplies it.
        If feed10.AdditionalElements.Count > 0 Then
            Dim additionalElement As ScopedElement
            additionalElement = feed10.AdditionalElements.Item(0)
            insertDataRow("", "xmlns " & additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri))
        Else

            For Each entry As AtomEntry10 In feed10.Entries
                If entry.AdditionalElements.Count > 0 Then
                    Dim additionalElement As ScopedElement
                    additionalElement = entry.AdditionalElements.Item(0)
                    If additionalElement.NamespaceUri.AbsoluteUri.Length Then
                        insertDataRow("", "xmlns:" & additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri))
                    End If
                    Exit For
                End If
            Next
        End If

        If feed10.Title.Content.Length <> 0 Then insertDataRow("Title", "", XMLEncoding(feed10.Title.Content))
        If feed10.Title.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed10.Title.Type))
        If feed10.Title.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed10.Title.Mode.ToString)


        ' Each category always adds Term, Label and Scheme rows, without checking for empty or
        ' default values.
        If feed10.Categories IsNot Nothing Then
            For Each category As AtomCategoryConstruct In feed10.Categories
                insertDataRow("Category", "", "")
                insertDataRow("", "Term", XMLEncoding(category.Term))
                insertDataRow("", "Label", XMLEncoding(category.Label))
                insertDataRow("", "Scheme", XMLEncoding(category.Scheme.AbsoluteUri))
            Next
        End If

        If feed10.Links IsNot Nothing Then
            For Each link As AtomLink In feed10.Links
                insertDataRow("Link", "", "")
                insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel))
                insertDataRow("", "Type", Utility.ParseMediaType(link.Type))
                If link.HRef IsNot DefaultValues.FeedUri Then insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri))
                If link.HrefLang <> DefaultValues.Language Then insertDataRow("", "HrefLang", Utility.ParseLanguage(link.HrefLang))
                ' The code treats a link length of -1 as "not given" and adds a row for any other
                ' value.
                If link.Length <> -1 Then insertDataRow("", "Length", link.Length.ToString)
                If link.Title.Length Then insertDataRow("", "Title", XMLEncoding(link.Title))
            Next
        End If

        ' Author emails of any non-zero length add one Email row. Both branches produce the same
        ' row.
        If feed10.Authors IsNot Nothing Then
            For Each author As AtomPersonConstruct In feed10.Authors
                insertDataRow("Author", "", "")
                If author.Name.Length Then insertDataRow("", "Name", XMLEncoding(author.Name))
                If author.Uri IsNot DefaultValues.FeedUri Then insertDataRow("", "Uri", XMLEncoding(author.Uri.AbsoluteUri))
                If author.Email.Length >= 45 Then
                    insertDataRow("", "Email", XMLEncoding(author.Email))
                ElseIf author.Email.Length Then
                    insertDataRow("", "Email", XMLEncoding(author.Email))
                End If
            Next
        End If

        If feed10.Contributors IsNot Nothing Then
            For Each contributor As AtomPersonConstruct In feed10.Contributors
                insertDataRow("Contributor", "", "")
                If contributor.Name.Length Then insertDataRow("", "Name", XMLEncoding(contributor.Name))
                If contributor.Uri IsNot DefaultValues.FeedUri Then insertDataRow("", "Uri", XMLEncoding(contributor.Uri.AbsoluteUri))
                If contributor.Email.Length Then insertDataRow("", "Email", XMLEncoding(contributor.Email))
            Next
        End If


        ' Id is compared by reference with the shared default URI, as for links.
        If feed10.Id IsNot DefaultValues.FeedUri Then insertDataRow("Id", "", XMLEncoding(feed10.Id.AbsoluteUri))

        ' Icon and Logo must exist and have non-empty content to add a row.
        If feed10.Icon IsNot Nothing AndAlso feed10.Icon.Content.Length Then insertDataRow("Icon", "", XMLEncoding(feed10.Icon.Content))
        If feed10.Logo IsNot Nothing AndAlso feed10.Logo.Content.Length Then insertDataRow("Logo", "", XMLEncoding(feed10.Logo.Content))

        If feed10.Rights IsNot Nothing Then
            If feed10.Rights.Content.Length Then insertDataRow("Rights", "", XMLEncoding(feed10.Rights.Content))
            If feed10.Rights.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed10.Rights.Mode.ToString)
            If feed10.Rights.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed10.Rights.Type))
        End If


        ' The feed's updated date is formatted by ParseDate. The subtitle rows follow the same
        ' rules as the title rows.
        If feed10.Updated IsNot Nothing Then insertDataRow("Updated", "", ParseDate(feed10.Updated))

        If feed10.Subtitle IsNot Nothing Then
            If feed10.Subtitle.Content.Length Then insertDataRow("SubTitle", "", XMLEncoding(feed10.Subtitle.Content))
            If feed10.Subtitle.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", feed10.Subtitle.Mode.ToString)
            If feed10.Subtitle.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(feed10.Subtitle.Type))
        End If

        Return dtAtomFeeds
    End Function

    ''' <summary>
    ''' Lists the first Atom 0.3 entry of the feed in the shared table. This must be called after
    ''' DisplayFeed03, which creates the table and its columns.
    ''' </summary>
    Private Function DisplayEntry03(ByVal feed03 As AtomFeed03) As DataTable
        ' Clear drops only the rows, so the columns set by DisplayFeed03 stay. The feed grid has
        ' already built its items during its DataBind, so clearing here does not empty it.
        dtAtomFeeds.Clear()

        ' For an empty feed the loop body never runs, and an empty table is returned.
        For Each entry As AtomEntry03 In feed03.Entries
            If entry.Title.Content.Length Then insertDataRow("Title", "", XMLEncoding(entry.Title.Content))
            If entry.Title.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", entry.Title.Mode.ToString)
            If entry.Title.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type))


            If entry.Links IsNot Nothing Then
                For Each link As AtomLink In entry.Links
                    insertDataRow("Link", "", "")
                    insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel))
                    insertDataRow("", "Type", Utility.ParseMediaType(link.Type))
                    If link.HRef IsNot DefaultValues.FeedUri Then insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri))
                    If link.Title.Length Then insertDataRow("", "Title", XMLEncoding(link.Title))
                Next
            End If

            If entry.Author IsNot Nothing Then
                insertDataRow("Author", "", "")
                If entry.Author.Name.Length Then insertDataRow("", "Name", XMLEncoding(entry.Author.Name))
                If entry.Author.Uri IsNot DefaultValues.FeedUri Then insertDataRow("", "Url", XMLEncoding(entry.Author.Url.AbsoluteUri))
                If entry.Author.Email.Length Then insertDataRow("", "Email", XMLEncoding(entry.Author.Email))
            End If

            If entry.Contributors IsNot Nothing Then
                For Each contributor As AtomPersonConstruct In entry.Contributors
                    insertDataRow("Contribute", "", "")
                    If contributor.Name.Length Then insertDataRow("", "Name", XMLEncoding(contributor.Name))
                    If contributor.Url IsNot DefaultValues.FeedUri Then insertDataRow("", "Url", XMLEncoding(contributor.Url.AbsoluteUri))
                    If contributor.Email.Length Then insertDataRow("", "Email", XMLEncoding(contributor.Email))
                Next
            End If

            ' The Id must be a non-default object and have a non-empty absolute URI to add a row.
            If entry.Id IsNot DefaultValues.FeedUri AndAlso entry.Id.AbsoluteUri.Length Then insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri))
            If entry.Modified IsNot Nothing Then insertDataRow("Modified", "", ParseDate(entry.Modified))
            If entry.Issued IsNot Nothing Then insertDataRow("Issued", "", ParseDate(entry.Issued))
            If entry.Created IsNot Nothing Then insertDataRow("Created", "", ParseDate(entry.Created))

            If entry.Summary IsNot Nothing Then
                If entry.Summary.Content.Length Then insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content))
                If entry.Summary.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type))
                If entry.Summary.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", entry.Summary.Mode.ToString)
            End If

            If entry.Contents IsNot Nothing Then
                For Each content As AtomContent In entry.Contents
                    insertDataRow("Content", "", XMLEncoding(content.Content))

                    If content.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(content.Type))
                    If content.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", content.Mode.ToString)
                Next
            End If

            ' Extension elements are listed as "prefix:localname" attribute rows. Only elements
            ' with both a prefix and content appear.
            If entry.AdditionalElements IsNot Nothing Then
                For Each additionalElement As ScopedElement In entry.AdditionalElements
                    If additionalElement.NamespacePrefix.Length AndAlso additionalElement.Content.Length Then
                        insertDataRow("", XMLEncoding(additionalElement.NamespacePrefix) & ":" & additionalElement.LocalName, XMLEncoding(additionalElement.Content))
                    End If
                Next
            End If
            ' This exit makes only the first entry appear, however many the feed contains.
            Exit For

        Next
        Return dtAtomFeeds
    End Function

    ''' <summary>
    ''' Atom 1.0 counterpart of DisplayEntry03. It reuses the table from DisplayFeed10 and adds 1.0
    ''' entry parts such as categories, published date, rights and sources.
    ''' </summary>
    Private Function DisplayEntry10(ByVal feed10 As AtomFeed10) As DataTable
        ' Rows are cleared but the columns built by DisplayFeed10 are kept. This is why
        ' DisplayFeed10 must run first.
        dtAtomFeeds.Clear()
        For Each entry As AtomEntry10 In feed10.Entries
            If entry.Title.Content.Length <> 0 Then insertDataRow("Title", "", XMLEncoding(entry.Title.Content))
            If entry.Title.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", entry.Title.Mode.ToString)
            If entry.Title.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type))

            ' Unlike the 0.3 version, Links is iterated without a null check.
            For Each link As AtomLink In entry.Links
                insertDataRow("Link", "", "")
                insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel))
                insertDataRow("", "Type", Utility.ParseMediaType(link.Type))
                If link.HRef IsNot DefaultValues.FeedUri Then insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri))
                If link.Title.Length Then insertDataRow("", "Title", XMLEncoding(link.Title))
                If link.Length <> -1 Then insertDataRow("", "Length", link.Length.ToString)
                If link.HrefLang <> DefaultValues.Language Then insertDataRow("", "Launguage", Utility.ParseLanguage(link.HrefLang))
            Next

            If entry.Categories IsNot Nothing Then
                For Each category As AtomCategoryConstruct In entry.Categories
                    insertDataRow("Category", "", "")
                    If category.Term.Length Then insertDataRow("", "Term", category.Term)
                    If category.Scheme IsNot DefaultValues.FeedUri Then insertDataRow("", "Scheme", XMLEncoding(category.Scheme.AbsoluteUri))
                    If category.Label.Length Then insertDataRow("", "Label", category.Label)
                Next
            End If

            If entry.Authors IsNot Nothing Then
                For Each author As AtomPersonConstruct In entry.Authors
                    insertDataRow("Author", "", "")
                    If author.Name.Length Then insertDataRow("", "Name", XMLEncoding(author.Name))
                    If author.Uri IsNot DefaultValues.FeedUri Then insertDataRow("", "Uri", XMLEncoding(author.Uri.AbsoluteUri))
                    If author.Email.Length Then insertDataRow("", "Email", XMLEncoding(author.Email))
                Next
            End If

            If entry.Contributors IsNot Nothing Then
                For Each contributor As AtomPersonConstruct In entry.Contributors
                    insertDataRow("Contribute", "", "")
                    If contributor.Name.Length Then insertDataRow("", "Name", contributor.Name)
                    If contributor.Uri IsNot DefaultValues.FeedUri Then insertDataRow("", "Url", XMLEncoding(contributor.Uri.AbsoluteUri))
                    If contributor.Email.Length Then insertDataRow("", "Email", XMLEncoding(contributor.Email))
                Next
            End If

            If entry.Updated IsNot Nothing Then insertDataRow("Updated", "", ParseDate(entry.Updated))
            If entry.Id IsNot DefaultValues.FeedUri AndAlso entry.Id.AbsoluteUri.Length Then insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri))
            If entry.Published IsNot Nothing Then insertDataRow("Published", "", ParseDate(entry.Published))

            If entry.Summary IsNot Nothing Then
                insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content))
                If entry.Summary.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type))
                If entry.Summary.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", entry.Summary.Mode.ToString)
            End If

            ' Content is read without a null check on entry.Content. Its rows appear only when the
            ' text is non-empty.
            If entry.Content.Content.Length <> 0 Then
                insertDataRow("Content", "", XMLEncoding(entry.Content.Content))
                If entry.Content.Type <> DefaultValues.MediaType Then insertDataRow("", "Type", Utility.ParseMediaType(entry.Content.Type))
                If entry.Content.Mode <> DefaultValues.Mode Then insertDataRow("", "Mode", entry.Content.Mode.ToString)
            End If


            If entry.Rights IsNot Nothing AndAlso entry.Rights.Content.Length Then insertDataRow("Rights", "", XMLEncoding(entry.Rights.Content))

            ' Each source adds a heading row, then Id, Rights, Title and Updated rows. Of these,
            ' Rights is not passed through XMLEncoding.
            If entry.Source IsNot Nothing Then
                For Each source As AtomSourceConstruct In entry.Source
                    insertDataRow("Source", "", "")
                    If source.Id IsNot DefaultValues.FeedUri AndAlso source.Id.AbsoluteUri.Length Then insertDataRow("", "Id", XMLEncoding(source.Id.AbsoluteUri))
                    If source.Rights.Length Then insertDataRow("", "Rights", source.Rights)
                    If source.Title.Length Then insertDataRow("", "Title", XMLEncoding(source.Title))
                    If source.Updated.DateTime.ToString() IsNot Nothing Then insertDataRow("", "Updated", ParseDate(source.Updated))
                Next
            End If

            ' Extension elements with a prefix are shown as two rows. The first holds the prefix
            ' and the local name; the next puts the content in the element column. Any non-empty
            ' content gives these same two rows, whatever its length.
            If entry.AdditionalElements IsNot Nothing Then
                For Each additionalElement As ScopedElement In entry.AdditionalElements
                    If additionalElement.NamespacePrefix.Length Then
                        If additionalElement.Content.Length > 45 Then
                            insertDataRow(XMLEncoding(additionalElement.NamespacePrefix), "", additionalElement.LocalName)
                            insertDataRow(XMLEncoding(additionalElement.Content), "", "")
                        ElseIf additionalElement.Content.Length Then
                            insertDataRow(XMLEncoding(additionalElement.NamespacePrefix), "", additionalElement.LocalName)
                            insertDataRow(XMLEncoding(additionalElement.Content), "", "")
                        End If
                    End If
                Next
            End If
            ' Only the first entry is listed, as in DisplayEntry03.
            Exit For

        Next

        Return dtAtomFeeds
    End Function

    ''' <summary>
    ''' Styles only data rows (Item and AlternatingItem), so header and footer keep the grid's own
    ''' style. Cells 0–2 follow the table's column order (element, attribute, value), and the widths
    ''' add up to 100%.
    ''' </summary>
    Private Sub dgAtomFeed_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If (e.Item.ItemType = ListItemType.Item) OrElse (e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' Cells is indexed directly, so this relies on every data row having the three columns
            ' that DisplayFeed creates.
            e.Item.Cells(0).Width = Unit.Percentage(15)
            e.Item.Cells(0).BackColor = Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(15)
            e.Item.Cells(1).ForeColor = Color.Blue
            e.Item.Cells(2).Width = Unit.Percentage(70)
            e.Item.Cells(2).ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same per-row styling as the feed grid, applied to the entry grid, which binds the same
    ''' three-column table.
    ''' </summary>
    Private Sub dgEntry_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If (e.Item.ItemType = ListItemType.Item) OrElse (e.Item.ItemType = ListItemType.AlternatingItem) Then
            e.Item.Cells(0).Width = Unit.Percentage(15)
            e.Item.Cells(0).BackColor = Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(15)
            e.Item.Cells(1).ForeColor = Color.Blue
            e.Item.Cells(2).Width = Unit.Percentage(70)
            e.Item.Cells(2).ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Both list items use the same resource string as text and value, because btnLoad_Click loads
    ''' the feed from SelectedValue.
    ''' </summary>
    Private Sub fillURLs()
        ddlURL.Items.Add(New ListItem(stringManager.GetString("strAtom03Url"), stringManager.GetString("strAtom03Url")))
        ddlURL.Items.Add(New ListItem(stringManager.GetString("strAtom10Url"), stringManager.GetString("strAtom10Url")))
    End Sub

    ' This function replaces the XML entities in the string passed and removes line breaks
    Private Function XMLEncoding(ByVal stitle As String) As String
        ' Decodes the five common XML entities, removes every LF and CR, and trims outer
        ' whitespace. The result is later HTML-encoded by insertDataRow, so the grid shows the
        ' text literally.
        Dim sEncodeTitle As StringBuilder = New StringBuilder(stitle)
        ' "&amp;" is replaced last, so double-encoded text decodes only once. For example,
        ' "&amp;lt;" matches none of the earlier patterns and becomes "&lt;", not "<".
        sEncodeTitle.Replace("&apos;", "'").Replace("&quot;", """").Replace("&lt;", "<").Replace("&gt;", ">").Replace(vbLf, "").Replace(vbCr, "").Replace("&amp;", "&")
        ' Trim runs after line breaks are removed, so whitespace left at the ends is also dropped.
        Return sEncodeTitle.ToString.Trim
    End Function
    'This function converts DateTime to string with timezone info as per the Atom Standard 
    Private Function ParseDate(ByVal dtDate As AtomDateConstruct) As String
        ' Builds an ISO-style date ("s" pattern) with an Atom time-zone suffix. A default offset
        ' gives "Z"; any other offset gives a signed hours and minutes suffix.
        Dim strDate, strTimeZone, strTimeZoneSign As String
        Dim formatProvider As IFormatProvider = CultureInfo.CurrentCulture
        strTimeZone = String.Empty
        strTimeZoneSign = String.Empty
        'If the offset is the default offset then Append "Z"
        If TimeSpan.Compare(dtDate.UtcOffset, DefaultValues.UtcOffset) = 0 Then
            ' For example, a date at the default offset prints as "2005-07-31T12:29:29Z".
            strTimeZone = "Z"
        Else
            ' TimeSpan.ToString gives "hh:mm:ss", so dropping the last three characters keeps
            ' "hh:mm". For example, 05:30:00 becomes "05:30", and a "+" is then prepended, giving
            ' "+05:30".
            strTimeZone = dtDate.UtcOffset.ToString.Substring(0, (dtDate.UtcOffset.ToString.Length - 3))
            strTimeZoneSign = "+"
            ' If the timezone begins with a minus sign, do not apppend a plus sign
            If strTimeZone.Substring(0, 1).Equals("-") = True Then strTimeZoneSign = String.Empty
        End If

        ' The "s" sortable pattern gives the same layout in every culture, so the current culture
        ' here does not change the digits' order.
        strDate = dtDate.DateTime.ToString("s", formatProvider)

        'format final string
        Return String.Format(formatProvider, "{0}{1}{2}", strDate, strTimeZoneSign, strTimeZone)
    End Function

    ''' <summary>
    ''' Appends one row to dtAtomFeeds using the columns built by the last DisplayFeed call. Empty
    ''' strings leave a cell blank, which is how heading and attribute rows are laid out.
    ''' </summary>
    Private Sub insertDataRow(ByVal strTag As String, ByVal strAttribute As String, ByVal strValue As String)
        dr = dtAtomFeeds.NewRow
        ' Every cell is HTML-encoded here, after XMLEncoding has decoded entities. Feed text shows
        ' as literal characters in the grid rather than being rendered as markup.
        dr(colTag) = HttpUtility.HtmlEncode(strTag)
        dr(colAttribute) = HttpUtility.HtmlEncode(strAttribute)
        dr(colValue) = HttpUtility.HtmlEncode(strValue)
        dtAtomFeeds.Rows.Add(dr)
    End Sub

End Class
