#Region " Imports "

Imports System.Web.HttpContext
Imports Web20Tools.Feed.Atom
Imports System.Resources
Imports Web20Tools.ExceptionFramework

#End Region

''' <summary>
''' Lets a user choose an Atom feed URL, either from a fixed list or typed in, and convert that feed
''' to Atom 0.3 or 1.0. Page_Load fills the list and attaches the client-side click scripts on the
''' first request only. btnLoad_Click loads the license, attaches the button script again and then
''' calls Convert. Convert loads the feed, converts it when its version differs from the target,
''' stores the result in Session("AtomFeed") and shows links to AtomShowFeed.aspx. Every failure is
''' caught in btnLoad_Click, which clears the result links and the session entry and shows an
''' HTML-encoded error with a view-error link.
''' </summary>
Public Class AtomConvert
    Inherits System.Web.UI.Page

#Region " Controls "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblCreated As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXMLtop As System.Web.UI.WebControls.HyperLink
    Protected WithEvents rdSelectUrl As System.Web.UI.WebControls.RadioButton
    Protected WithEvents ddlURL As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rdEnterUrl As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblConvertVer As System.Web.UI.WebControls.Label
    Protected WithEvents ddlConvertVer As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnLoad As System.Web.UI.WebControls.Button
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreatedBottom As System.Web.UI.WebControls.Label
    Protected WithEvents hlOpenXML As System.Web.UI.WebControls.HyperLink

#End Region

    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Every label text, message and sample URL on this page is read from the
    ''' Samples.SamplesResource table in this assembly.
    ''' </summary>
    Dim stringManager As New ResourceManager("Samples.SamplesResource", _
                      System.Reflection.Assembly.GetExecutingAssembly())

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The list is filled only on the first request, because on a postback fillURLs would add
        ' both sample URLs to ddlURL again.
        If (Not IsPostBack) Then

            'Add values to url controls
            fillURLs()

            ' The text box starts disabled with a prefilled prefix, which matches rdSelectUrl
            ' being checked by default below.
            txtURL.Enabled = False
            txtURL.Text = stringManager.GetString("strHttp")

            rdSelectUrl.Checked = True

            rdSelectUrl.Attributes.Add("OnClick", "return EnableDisableURLControls();")
            rdEnterUrl.Attributes.Add("OnClick", "return EnableDisableURLControls();")
            LoadAttribute()

            ' The handler's return value is passed back, so a false result stops the browser from
            ' following the link.
            hlViewError.Attributes.Add("OnClick", "return ShowError();")

        End If

    End Sub

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        '
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
        ' InitializeComponent runs before the base OnInit, so Page_Load is attached before the
        ' Load event fires.
        MyBase.OnInit(e)
    End Sub

    Private Sub InitializeComponent()
        AddHandler btnLoad.Click, New System.EventHandler(AddressOf btnLoad_Click)
        AddHandler Me.Load, New System.EventHandler(AddressOf Page_Load)
    End Sub

    ''' <summary>
    ''' The order matters: the license is loaded first, the button script is attached again, and
    ''' only then does Convert run. The error link and lblError are cleared only when all three
    ''' steps succeed.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            'Load license information.
            License.LoadLicense()

            'Add the client-side attributes to the controls.
            LoadAttribute()

            'Convert the object and save it in a session variable.
            Convert()

            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")

        Catch ex As AtomReaderException

            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")

            'Display the license exception if the user is unlicensed,
            'otherwise display the error message.
            If ex.Message = stringManager.GetString("strUnlicensed") Then
                lblMsg.Text = stringManager.GetString("strLicenseException")
            Else
                lblMsg.Text = Server.HtmlEncode(ex.Message)
            End If

            ' The stored feed is cleared so that a feed from an earlier successful conversion
            ' cannot still be opened after a failure.
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            ' "#" keeps the link on the current page, so only its client-side handler acts on a
            ' click.
            hlViewError.NavigateUrl = "#"
            lblError.Text = Server.HtmlEncode(ex.Message)

        Catch ex As InvalidLicenseException

            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strLicenseException")
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = Server.HtmlEncode(ex.Message)

        Catch ex As InvalidLicenseInfoException

            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = Server.HtmlEncode(ex.Message)

        Catch ex As Exception

            lblCreated.Text = stringManager.GetString("strBlank")
            lblCreatedBottom.Text = stringManager.GetString("strBlank")
            hlOpenXML.Text = stringManager.GetString("strBlank")
            hlOpenXMLtop.Text = stringManager.GetString("strBlank")
            lblMsg.Text = stringManager.GetString("strConvertError")
            Session("AtomFeed") = Nothing

            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = Server.HtmlEncode(ex.Message)

        End Try

    End Sub

    Private Sub LoadAttribute()
        ' The result of checkURL is returned, so a false value stops the postback and
        ' btnLoad_Click never runs.
        btnLoad.Attributes.Add("OnClick", "return checkURL();")

    End Sub

    ''' <summary>
    ''' Each item uses the same resource string for its text and its value, so ddlURL.SelectedValue
    ''' is the URL itself.
    ''' </summary>
    Private Sub fillURLs()

        'Atom Feed 0.3
        ddlURL.Items.Add(New System.Web.UI.WebControls.ListItem _
                               (stringManager.GetString("strAtom03Url"), _
                                stringManager.GetString("strAtom03Url")))

        'Atom Feed 1.0
        ddlURL.Items.Add(New System.Web.UI.WebControls.ListItem _
                               (stringManager.GetString("strAtom10Url"), _
                                stringManager.GetString("strAtom10Url")))


    End Sub

    Private Sub Convert()

        ' If neither radio button is checked, URL stays empty and that empty string is passed to
        ' AtomFeed.Load.
        Dim URL As String = String.Empty
        Dim isConverted As Boolean = False

        If rdSelectUrl.Checked Then
            URL = ddlURL.SelectedValue
        End If

        If rdEnterUrl.Checked Then
            If Not txtURL.Text.ToUpper().StartsWith("http://".ToUpper()) AndAlso Not txtURL.Text.ToUpper().StartsWith("https://".ToUpper()) Then
                txtURL.Text = "http://" & txtURL.Text
            End If
            URL = txtURL.Text
        End If

        ' The feed is first loaded generically only to read its version. When a conversion is
        ' needed, the version-specific loader fetches the same URL a second time.
        Dim atomObject As AtomFeed = AtomFeed.Load(URL)

        If ddlConvertVer.SelectedValue = "0.3" Then

            ' Any version other than Atom03 is loaded as 1.0, so only the two versions handled
            ' here are expected.
            If Not atomObject.Version = AtomVersion.Atom03 Then

                'If the version 1.0, convert it to 0.3.
                Dim atom10 As AtomFeed10 = AtomFeed10.Load(URL)

                Dim atom03 As AtomFeed03 = atom10.Convert(AtomVersion.Atom03)
                isConverted = True

                lblMsg.Text = stringManager.GetString("strBlank")

                Session.Add("AtomFeed", atom03)

            Else

                ' The feed is already 0.3, so nothing is converted. The message is formatted with
                ' the version, and the links and session entry are cleared.
                lblMsg.Text = String.Format(stringManager.GetString("strFeedMsg"), "0.3")

                lblCreated.Text = stringManager.GetString("strBlank")
                lblCreatedBottom.Text = stringManager.GetString("strBlank")
                hlOpenXML.Text = stringManager.GetString("strBlank")
                hlOpenXMLtop.Text = stringManager.GetString("strBlank")
                Session("AtomFeed") = Nothing

            End If

        End If

        ' This is a separate If rather than an ElseIf, but the two values exclude each other, so
        ' at most one branch runs. Any other selected value leaves isConverted False and lblMsg
        ' unchanged.
        If ddlConvertVer.SelectedValue = "1.0" Then

            'If the version 0.3, convert it to 1.0.
            If Not atomObject.Version = AtomVersion.Atom10 Then

                Dim atom03 As AtomFeed03 = AtomFeed03.Load(URL)

                Dim atom10 As AtomFeed10 = atom03.Convert(AtomVersion.Atom10)
                isConverted = True

                lblMsg.Text = stringManager.GetString("strBlank")

                ' Session.Add replaces any feed stored under the same key by an earlier
                ' conversion.
                Session.Add("AtomFeed", atom10)

            Else

                ' The feed is already 1.0, so nothing is converted and the previous result is
                ' cleared, just as in the 0.3 branch.
                lblMsg.Text = String.Format(stringManager.GetString("strFeedMsg"), "1.0")

                lblCreated.Text = stringManager.GetString("strBlank")
                lblCreatedBottom.Text = stringManager.GetString("strBlank")
                hlOpenXML.Text = stringManager.GetString("strBlank")
                hlOpenXMLtop.Text = stringManager.GetString("strBlank")
                Session("AtomFeed") = Nothing

            End If

        End If

        ' The result links are shown only after a real conversion, and they open AtomShowFeed.aspx
        ' in a new window. lblMsg is cleared again so that no earlier message stays next to the
        ' links.
        If isConverted Then

            lblCreated.Text = stringManager.GetString("strCreated")
            lblCreatedBottom.Text = stringManager.GetString("strCreated")
            hlOpenXML.Text = stringManager.GetString("strClick")
            hlOpenXMLtop.Text = stringManager.GetString("strClick")
            hlOpenXML.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx"
            hlOpenXML.Target = "_blank"
            hlOpenXMLtop.Target = "_blank"
            lblMsg.Text = stringManager.GetString("strBlank")

        End If

    End Sub

End Class
