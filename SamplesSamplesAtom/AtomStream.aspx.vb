Imports System.Web.UI.WebControls
Imports Web20Tools.Feed.Atom

''' <summary>
''' Lets the user pick a sample Atom URL or type one, loads that feed on the server when the button
''' is clicked, and on success opens AtomShowStream.aspx in a new window with the URL in its query
''' string. On failure it resets the form and shows a message, plus a link that reveals the
''' exception text.
''' </summary>
Public Class AtomStream
    Inherits System.Web.UI.Page

    'A common resource manager for the application
    Private stringManager As New System.Resources.ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly())

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents rdSelectUrl As System.Web.UI.WebControls.RadioButton
    Protected WithEvents ddlURL As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rdEnterUrl As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnCreate As System.Web.UI.WebControls.Button
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXML As System.Web.UI.WebControls.HyperLink
    Protected lblFeed As System.Web.UI.WebControls.Label
    Protected dgAtomFeed As System.Web.UI.WebControls.DataGrid
    Protected lblEntry As System.Web.UI.WebControls.Label
    Protected dgEntry As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' hlViewError and lblError work as a pair: both are blanked after a successful load, and both
    ''' are filled in by every catch block with the link label and the exception message.
    ''' </summary>
    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label
    '-------------------------------------------------------------------------
    ' Displays appropriate text in the ddlURL and enables/disables appropriate 
    ' controls based on user selections.
    '-------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Only the first request fills the drop-down and sets defaults; on postbacks view state
        ' keeps the items, so refilling would add each URL a second time.
        If Not IsPostBack Then

            fillURLs()
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdSelectUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();")
            rdEnterUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();")
            hlViewError.Attributes.Add("OnClick", "return ShowError();")

        End If

    End Sub
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        InitializeComponent()
        ' InitializeComponent runs before the base OnInit, so the Load and Click handlers are
        ' attached before the page raises those events.
        MyBase.OnInit(e)
    End Sub

    '------------------------------------------------------------------------------
    ' Required method for Designer support - do not modify 
    ' the contents of this method with the code editor.
    '------------------------------------------------------------------------------
    Private Sub InitializeComponent()
        AddHandler btnCreate.Click, AddressOf Me.btnCreate_Click
        AddHandler Me.Load, AddressOf Me.Page_Load

    End Sub
    '--------------------------------------------------------------------------------
    ' We see if the user has selected a URL from the drop-down or entered a URL. 
    ' Next we load the corrsponding feed. 
    '--------------------------------------------------------------------------------
    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' The license is loaded on every click, before any feed is read, so license failures
            ' land in the license catch blocks below.
            License.LoadLicense()
            lblMsg.Text = String.Empty

            Dim feed As AtomFeed
            If rdSelectUrl.Checked Then
                ' Loading here means a bad feed throws before RegisterClientScriptBlock runs, so
                ' the popup is opened only for a feed that parsed.
                feed = AtomFeed.Load(ddlURL.SelectedValue)
                ddlURL.Enabled = True
                txtURL.Enabled = False
                ' The script runs when the page renders and opens a new window that loads the same
                ' feed again and streams it as XML.
                Page.RegisterClientScriptBlock( _
                "", "<script language='javascript'>window.open('AtomShowStream.aspx?url=" + ddlURL.SelectedValue + "');</script>")

            Else
                If Not txtURL.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtURL.Text.ToUpper.StartsWith("https://".ToUpper) Then
                    txtURL.Text = "http://" + txtURL.Text
                End If
                feed = AtomFeed.Load(txtURL.Text)
                txtURL.Enabled = True
                ddlURL.Enabled = False
                ' UrlEncode does not encode the apostrophe, so it is replaced with %27 to keep the
                ' typed text from ending the single-quoted JavaScript string.
                Page.RegisterClientScriptBlock( _
                "", "<script language='javascript'>window.open('AtomShowStream.aspx?url=" + Server.UrlEncode(txtURL.Text).Replace("'", "%27") + "');</script>")
            End If

            ' Clears the error link and text left over from an earlier failed attempt.
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")


            lblError.Text = stringManager.GetString("strBlank")

        Catch ex As AtomReaderException
            ' Every catch block resets the form to drop-down mode, with the text box disabled and
            ' restored to its default text, and then sets its own message.
            hlOpenXML.Text = stringManager.GetString("strBlank")
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False

            ' A reader exception whose message equals the unlicensed resource string is shown as a
            ' license problem rather than a read error.
            If ex.Message = stringManager.GetString("strUnlicensed") Then
                lblMsg.Text = stringManager.GetString("strLicenseException")
            Else

                lblMsg.Text = stringManager.GetString("strErrorReading")
            End If

        
            hlViewError.Text = stringManager.GetString("strViewError")
            ' "#" keeps the link on this page, and its click runs the client ShowError handler
            ' attached in Page_Load.
            hlViewError.NavigateUrl = "#"

            lblError.Text = ex.Message


        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            hlOpenXML.Text = stringManager.GetString("strBlank")
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strLicenseException")


            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"

            lblError.Text = ex.Message

        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseInfoException
            hlOpenXML.Text = stringManager.GetString("strBlank")
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")


            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"

            lblError.Text = ex.Message

        Catch ex As Exception
            hlOpenXML.Text = stringManager.GetString("strBlank")
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")
            rdSelectUrl.Checked = True
            rdEnterUrl.Checked = False
            lblMsg.Text = stringManager.GetString("strErrorCreating")

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"

            lblError.Text = ex.Message
        End Try
    End Sub

    '-------------------------------------------------------------------------
    ' Fills the Atom Url drop-down list
    '-------------------------------------------------------------------------
    Private Sub fillURLs()
        ' The text and the value are the same resource string, so SelectedValue is the feed URL
        ' itself.
        ddlURL.Items.Add(New ListItem(stringManager.GetString("strAtom03Url"), stringManager.GetString("strAtom03Url")))
        ddlURL.Items.Add(New ListItem(stringManager.GetString("strAtom10Url"), stringManager.GetString("strAtom10Url")))
    End Sub


End Class
