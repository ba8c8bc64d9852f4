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
Imports System.Globalization

Imports Web20Tools.Feed.Atom
Imports Web20Tools.ExceptionFramework
Imports Web20Tools.Feed


''' <summary>
''' Builds one Atom 1.0 feed from several source feeds the user picks, keeping only the entries that
''' pass an optional keyword filter on title or summary. Page_Load fills the dropdowns and hooks up
''' client script handlers on the first request only. The add and remove buttons edit the URL list
''' box, which keeps its items across postbacks, and reset the status labels. The aggregate button
''' runs LoadFeeds, which loads each listed URL, converts 0.3 feeds to 1.0, and tests each entry
''' with ApplyConstraint. ApplyConstraint reads FilterItem and FilterOperation. A non-empty result
''' is stored in session under "AtomFeed", and the links then point to AtomShowFeed.aspx.
''' </summary>
Public Class AtomCombine
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Every text the page shows comes from the "Samples.SamplesResource" resources in this
    ''' assembly, including the "strBlank" entry used throughout to clear labels and links.
    ''' </summary>
    Dim stringManager As ResourceManager = New ResourceManager("Samples.SamplesResource", Reflection.Assembly.GetExecutingAssembly)
    Protected btnNext As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' This link's client click runs ShowError, and LoadFeeds puts the caught exception's message
    ''' into lblError for it to reveal.
    ''' </summary>
    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The setup runs only on the first request, so a postback keeps the user's dropdown
        ' choices, radio state and client handlers instead of resetting them.
        If Not IsPostBack Then
            FillUrls()
            ' The page starts in dropdown mode, so the free-text URL box is disabled until the
            ' other radio button is chosen.
            txtEnterUrl.Enabled = False
            rdddl.Checked = True

            ' Returning the script's result from onclick lets the client function cancel the
            ' click; a false result stops the button's postback.
            rdddl.Attributes.Add("OnClick", "return EnableDisable();")
            rdtxt.Attributes.Add("OnClick", "return EnableDisable();")
            btnAddUrls.Attributes.Add("OnClick", "return AddUrls();")
            btnAggregate.Attributes.Add("OnClick", "return Aggregate();")
            hlViewError.Attributes.Add("OnClick", "return ShowError();")

        End If

    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblCreated As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXMLTop As System.Web.UI.WebControls.HyperLink
    Protected WithEvents rdddl As System.Web.UI.WebControls.RadioButton
    Protected WithEvents ddlUrls As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rdtxt As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtEnterUrl As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAddUrls As System.Web.UI.WebControls.Button
    Protected WithEvents btnRemove As System.Web.UI.WebControls.Button
    Protected WithEvents lbURL As System.Web.UI.WebControls.ListBox
    Protected WithEvents txtchTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtchLink As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtchFeedId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtchAuthor As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlitem As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddloption As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtKeyword As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAggregate As System.Web.UI.WebControls.Button
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreatedBottom As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXML As System.Web.UI.WebControls.HyperLink

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
        ' InitializeComponent runs before the base OnInit, so designer wiring is in place before
        ' the page raises its Init event.
        MyBase.OnInit(e)
    End Sub

#End Region

    ''' <summary>
    ''' Each list is cleared before it is filled, so a repeated call does not duplicate items.
    ''' Display text and value are the same for the URLs, and the filter values are the ones
    ''' FilterItem and FilterOperation lowercase and match.
    ''' </summary>
    Private Sub FillUrls()


        ddlUrls.Items.Clear()
        ddlUrls.Items.Add(New ListItem(stringManager.GetString("strAtom03Url"), stringManager.GetString("strAtom03Url")))
        ddlUrls.Items.Add(New ListItem(stringManager.GetString("strAtom10Url"), stringManager.GetString("strAtom10Url")))

        ddlitem.Items.Clear()
        ddlitem.Items.Add(New ListItem("Title", "Title"))
        ddlitem.Items.Add(New ListItem("Content", "Content"))

        ddloption.Items.Clear()
        ddloption.Items.Add(New ListItem("StartsWith", "StartsWith"))
        ddloption.Items.Add(New ListItem("EndsWith", "EndsWith"))
        ddloption.Items.Add(New ListItem("Contains", "Contains"))
        ddloption.Items.Add(New ListItem("Equals", "Equals"))
        ' The value has no space, so lowercasing it gives "notequals", which FilterOperation
        ' recognises; the display text "Not Equals" would not match.
        ddloption.Items.Add(New ListItem("Not Equals", "NotEquals"))


    End Sub

    Private Sub btnAggregate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggregate.Click
        LoadFeeds()
    End Sub
    Private Sub LoadFeeds()
        Try
            ' The license check comes first, so a license failure stops before any feed is fetched
            ' and lands in one of the license-specific handlers below.
            Call License.LoadLicense()
            Dim aggregatedFeed As AtomFeed10
            Dim feed10 As AtomFeed10
            aggregatedFeed = New AtomFeed10
            If (Not txtchFeedId.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtchFeedId.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtchFeedId.Text = "http://" + txtchFeedId.Text
            End If

            Dim outlink As AtomLink
            Dim feed As AtomFeed
            Dim feed03 As AtomFeed03
            Dim i As Int32 = 0
            ' URLs are processed in list order, so the aggregated entries follow that order and
            ' then each feed's own entry order. A URL listed twice contributes its entries twice.
            While (i < lbURL.Items.Count)
                feed = AtomFeed.Load(lbURL.Items(i).Value)
                ' Converting 0.3 feeds up front means the loop below always sees AtomEntry10
                ' entries, whatever version each source was.
                If (feed.Version = AtomVersion.Atom03) Then
                    feed03 = DirectCast(feed, AtomFeed03)
                    feed10 = feed03.Convert(AtomVersion.Atom10)
                Else
                    ' Any feed that is not 0.3 is cast straight to AtomFeed10. If the loaded
                    ' object is some other type, the cast throws and the general handler reports
                    ' it.
                    feed10 = DirectCast(feed, AtomFeed10)
                End If

                For Each entry As AtomEntry10 In feed10.Entries()
                    If (ApplyConstraint(entry)) Then

                        ' `Is` compares references, so only an Id that is the shared default
                        ' instance itself is replaced with the aggregated feed's id; an equal but
                        ' separate FeedUri is kept.
                        If (entry.Id Is Web20Tools.Feed.Atom.DefaultValues.FeedUri) Then
                            entry.Id = New FeedUri(txtchFeedId.Text)
                        End If

                        aggregatedFeed.Entries.Add(entry)
                    End If
                Next
                i += 1
            End While

            outlink = New AtomLink()
            ' Uses the same scheme defaulting as the feed id. The result becomes the single link
            ' on the combined feed.
            If (Not txtchLink.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtchLink.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtchLink.Text = "http://" + txtchLink.Text
            End If
            outlink.HRef = New FeedUri(txtchLink.Text)

            aggregatedFeed.Links.Add(outlink)

            ' The feed id is set after the loop but from the same normalised text given to entries
            ' that had no id, so both carry the same value.
            aggregatedFeed.Id = New FeedUri(txtchFeedId.Text)


            Dim chtitle As AtomContentConstruct = New AtomContentConstruct("Title", txtchTitle.Text)
            aggregatedFeed.Title = chtitle


            Dim author As AtomPersonConstruct = New AtomPersonConstruct
            author.Name = txtchAuthor.Text

            Dim updated As AtomDateConstruct = New AtomDateConstruct
            ' The Updated stamp is the server's local time at the moment of aggregation, not taken
            ' from any source feed.
            updated.DateTime = System.DateTime.Now
            aggregatedFeed.Updated = updated

            aggregatedFeed.Authors.Add(author)
            ' Only a feed with at least one entry is put in session and linked. With zero matches
            ' the links are blanked and the no-match message is shown instead.
            If (aggregatedFeed.Entries.Count <> 0) Then
                ' HttpSessionState.Add overwrites an existing key, so each successful run replaces
                ' the previously stored feed.
                Session.Add("AtomFeed", aggregatedFeed)
                lblCreated.Text = stringManager.GetString("strCreated")
                lblCreatedBottom.Text = stringManager.GetString("strCreated")
                hlOpenXML.Text = stringManager.GetString("strClick")
                hlOpenXMLTop.Text = stringManager.GetString("strClick")

                hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
                hlOpenXMLTop.NavigateUrl = "AtomShowFeed.aspx"

                ' Both links open the display page in a new window, leaving this page and its URL
                ' list intact.
                hlOpenXML.Target = "_blank"
                hlOpenXMLTop.Target = "_blank"
                lblMsg.Text = stringManager.GetString("strBlank")
            Else
                lblCreated.Text = stringManager.GetString("strBlank")
                lblCreatedBottom.Text = stringManager.GetString("strBlank")
                hlOpenXML.Text = stringManager.GetString("strBlank")
                hlOpenXMLTop.Text = stringManager.GetString("strBlank")
                lblMsg.Text = stringManager.GetString("strNoMatch")
            End If
            ' A success clears any error link and text left by an earlier failed run.
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")

        Catch invexp As InvalidLicenseException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLTop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            Session("AtomFeed") = Nothing
            hlViewError.Text = stringManager.GetString("strViewError")
            ' "#" gives the link a target so it renders as clickable, and its client ShowError
            ' handler does the work.
            hlViewError.NavigateUrl = "#"
            lblError.Text = invexp.Message

        Catch invinfoexp As InvalidLicenseInfoException
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLTop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            Session("AtomFeed") = Nothing
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = invinfoexp.Message


        Catch e As Exception
            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLTop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strErrorCreating")
            Session("AtomFeed") = Nothing
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = e.Message
        End Try
    End Sub

    Private Sub btnAddUrls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddUrls.Click
        ' Dropdown mode adds the chosen sample URL as both text and value. Text mode normalises
        ' the typed URL the same way LoadFeeds does. No duplicate check is made in either mode.
        If (rdddl.Checked = True) Then
            lbURL.Items.Add(ddlUrls.SelectedValue)
            txtEnterUrl.Enabled = False
            ddlUrls.Enabled = True
        ElseIf (rdtxt.Checked = True) Then
            If (Not txtEnterUrl.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtEnterUrl.Text.ToUpper.StartsWith("https://".ToUpper)) Then
                txtEnterUrl.Text = "http://" + txtEnterUrl.Text
            End If
            lbURL.Items.Add(txtEnterUrl.Text)
            ddlUrls.Enabled = False
            txtEnterUrl.Enabled = True
            ' After a typed URL is added, the box is refilled with the "strHttp" resource ready
            ' for the next entry.
            txtEnterUrl.Text = stringManager.GetString("strHttp")
        End If
        ' Any edit to the list clears the status and result links, so a message about an earlier
        ' aggregate is not left showing for a different list.
        lblMsg.Text = stringManager.GetString("strBlank")
        lblCreated.Text = stringManager.GetString("strBlank")
        lblCreatedBottom.Text = stringManager.GetString("strBlank")
        hlOpenXML.Text = stringManager.GetString("strBlank")
        hlOpenXMLTop.Text = stringManager.GetString("strBlank")
        hlViewError.Text = stringManager.GetString("strBlank")

    End Sub
    ''' <summary>
    ''' Maps the dropdown value to the lowercase key ApplyConstraint compares. An unrecognised value
    ''' yields an empty string, which matches no branch there, so every entry is rejected whenever a
    ''' keyword is given.
    ''' </summary>
    Private Function FilterItem() As String
        Dim filterElement As String = String.Empty
        Dim filterStr As String = Me.ddlitem.SelectedValue.ToLower()
        If filterStr = "title" Then
            filterElement = "title"
        ElseIf filterStr = "content" Then
            filterElement = "content"
        ElseIf filterStr = "link" Then
            filterElement = "link"
        End If
        Return filterElement
    End Function
    ''' <summary>
    ''' Lowercases the dropdown value and passes through only the five known operations; anything
    ''' else becomes empty, and ApplyConstraint then returns False.
    ''' </summary>
    Private Function FilterOperation() As String
        Dim filterOper As String = String.Empty
        Dim operStr As String = Me.ddloption.SelectedValue.ToLower()
        If operStr = "startswith" Then
            filterOper = "startswith"
        ElseIf operStr = "endswith" Then
            filterOper = "endswith"
        ElseIf operStr = "contains" Then
            filterOper = "contains"
        ElseIf operStr = "equals" Then
            filterOper = "equals"
        ElseIf operStr = "notequals" Then
            filterOper = "notequals"
        End If
        Return filterOper
    End Function
    Private Function ApplyConstraint(ByVal entry As AtomEntry10) As Boolean

        ' An empty keyword disables filtering. A keyword of only spaces is not empty here but
        ' trims to "", which StartsWith, EndsWith and IndexOf (returning 0) all treat as matching.
        If (Me.txtKeyword.Text.Length = 0) Then
            Return True
        End If

        Dim element As String = Me.FilterItem()
        Dim operation As String = Me.FilterOperation()

        If (element = "title") Then


            If (operation = "startswith") Then

                ' Both sides are trimmed and lowercased before comparing. For example, keyword "
                ' Atom " and title "Atom News" give "atom news".StartsWith("atom"), so the entry
                ' is kept.
                If (entry.Title.Content.Trim.ToLower.StartsWith(Me.txtKeyword.Text.Trim.ToLower)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "endswith") Then

                If (entry.Title.Content.Trim.ToLower.EndsWith(Me.txtKeyword.Text.Trim.ToLower)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "contains") Then

                If (entry.Title.Content.Trim.ToLower.IndexOf(Me.txtKeyword.Text.Trim.ToLower) = -1) Then
                    Return False
                Else
                    Return True
                End If
            ElseIf (operation = "equals") Then

                ' Equals and NotEquals use String.Compare with ignoreCase True under the current
                ' culture, so "ATOM" equals "atom" without lowercasing first.
                If (String.Compare(entry.Title.Content.Trim, Me.txtKeyword.Text.Trim, True, CultureInfo.CurrentCulture) = 0) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "notequals") Then

                If (String.Compare(entry.Title.Content.Trim, Me.txtKeyword.Text.Trim, True, CultureInfo.CurrentCulture) <> 0) Then
                    Return True
                Else
                    Return False
                End If
            End If

        End If


        ' "content" is tested against the entry's Summary, not a separate content element.
        If (element = "content") Then

            'An entry without a summary has no text that could match the keyword
            If (entry.Summary Is Nothing) Then
                Return operation = "notequals"
            End If

            If (operation = "startswith") Then

                If (entry.Summary.Content.Trim.ToLower.StartsWith(Me.txtKeyword.Text.Trim.ToLower)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "endswith") Then

                If (entry.Summary.Content.Trim.ToLower.EndsWith(Me.txtKeyword.Text.Trim.ToLower)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "contains") Then

                If (entry.Summary.Content.Trim.ToLower.IndexOf(Me.txtKeyword.Text.Trim.ToLower) = -1) Then
                    Return False
                Else
                    Return True
                End If
            ElseIf (operation = "equals") Then

                If (String.Compare(entry.Summary.Content.Trim, Me.txtKeyword.Text.Trim, True, CultureInfo.CurrentCulture) = 0) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf (operation = "notequals") Then

                If (String.Compare(entry.Summary.Content.Trim, Me.txtKeyword.Text.Trim, True, CultureInfo.CurrentCulture) <> 0) Then
                    Return True
                Else
                    Return False
                End If
            End If

        End If


        ' Reached only when the element or operation key was not recognised, so such entries are
        ' excluded.
        Return False
    End Function

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' SelectedIndex is -1 when nothing is selected, in which case the list is left unchanged
        ' and only the messages are cleared.
        If (lbURL.SelectedIndex > -1) Then
            lbURL.Items.Remove(lbURL.SelectedItem)
        End If
        lblMsg.Text = stringManager.GetString("strBlank")
        lblCreated.Text = stringManager.GetString("strBlank")
        lblCreatedBottom.Text = stringManager.GetString("strBlank")
        hlOpenXML.Text = stringManager.GetString("strBlank")
        hlOpenXMLTop.Text = stringManager.GetString("strBlank")
        hlViewError.Text = stringManager.GetString("strBlank")

    End Sub
End Class
