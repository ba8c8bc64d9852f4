Imports System.Web
Imports System.Data
Imports System.Reflection
Imports System.Resources
Imports System.Drawing
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Web20Tools.Feed.Crawler
Imports Web20Tools.ExceptionFramework
Imports Web20Tools.Feed.Atom

''' <summary>
''' An ASP.NET page that takes a site address, runs Atom feed auto-discovery on it, and shows the
''' feeds it finds in a grid or an error message. Page_Load fills in a default address on the first
''' request and attaches client-side script to the button and the error link. The click handler
''' loads the license, fixes the address's scheme and calls AtomFeed.Discover, turning each kind of
''' exception into a resource message. It then copies the results into a DataTable of encoded
''' strings and binds it, and the ItemDataBound handler styles each data row.
''' </summary>
Public Class AtomAdvancedFeedAutoDiscovery
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label
#End Region

    ''' <summary>
    ''' Every message on the page is read from this resource set by key; for example, strBlank is
    ''' used to clear a control.
    ''' </summary>
    Dim stringManager As New ResourceManager("Samples.SamplesResource", [Assembly].GetExecutingAssembly)

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults are set only on the first request, so a postback keeps the address the user
        ' typed.
        If Not IsPostBack Then
            dgFeeds.Visible = True
            txtSiteURL.Text = "http://news.google.com/"
            ' Visible was just set to True, so this branch always runs; a false return from
            ' checkForBlank cancels the button's submit.
            If dgFeeds.Visible = True Then
                btnDiscover.Attributes.Add("OnClick", "return checkForBlank();")
            End If
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
        End If
    End Sub
    Protected WithEvents txtSiteURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkRestrict As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnDiscover As System.Web.UI.WebControls.Button
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label

    Protected WithEvents dgFeeds As System.Web.UI.WebControls.DataGrid

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        '
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    Private Sub InitializeComponent()
        AddHandler Me.btnDiscover.Click, AddressOf Me.btnDiscover_Click
        AddHandler dgFeeds.ItemDataBound, New DataGridItemEventHandler(AddressOf Me.dgFeeds_ItemDataBound)

    End Sub


    Private Sub btnDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim feedInfoCollection As FeedInfoCollection = Nothing
        Dim data As New DataTable
        data.Locale = CultureInfo.InvariantCulture
        dgFeeds.DataSource = data
        lblMsg.Text = stringManager.GetString("strBlank")
        ' Restricted mode is on unless the checkbox is cleared, and the value goes to Discover as
        ' its third argument.
        Dim restricted As Boolean = True

        Try
            'Load license
            License.LoadLicense()

            If chkRestrict.Checked = False Then
                restricted = False
            End If
            If txtSiteURL.Text.ToUpper.StartsWith("http://".ToUpper) = False AndAlso txtSiteURL.Text.ToUpper.StartsWith("https://".ToUpper) = False Then
                txtSiteURL.Text = "http://" + txtSiteURL.Text
            End If
            ' A Nothing result is handled below as "unable", which is different from an empty
            ' collection, which shows the no-feed message.
            feedInfoCollection = AtomFeed.Discover(New Uri(txtSiteURL.Text), True, restricted)

            ' The error link and label are cleared only after Discover returns without throwing;
            ' each catch block sets its own values.
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")
            If feedInfoCollection Is Nothing Then
                lblMsg.Text = stringManager.GetString("strUnable")
                dgFeeds.Visible = False
                hlViewError.Text = stringManager.GetString("strViewError")
                hlViewError.NavigateUrl = "#"
                lblError.Text = stringManager.GetString("strUnable")
            End If


        Catch ex As InvalidLicenseException
            dgFeeds.Visible = False
            lblMsg.Text = stringManager.GetString("strLicenseException")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As InvalidLicenseInfoException
            dgFeeds.Visible = False
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As RestrictedFeatureException
            dgFeeds.Visible = False
            lblMsg.Text = stringManager.GetString("strRestricted")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As Exception
            dgFeeds.Visible = False
            ' The resource string's placeholder is filled with "ATOM".
            lblMsg.Text = String.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        End Try


        ' When any exception was caught, feedInfoCollection is still Nothing here, so this block
        ' is skipped.
        If Not feedInfoCollection Is Nothing Then
            If feedInfoCollection.Count > 0 Then
                Dim discovereddata As New DataTable
                discovereddata.Locale = CultureInfo.InvariantCulture
                discovereddata.Columns.Add("FeedUrl")
                discovereddata.Columns.Add("FeedType")
                discovereddata.Columns.Add("FeedTitle")
                discovereddata.Columns.Add("FeedContent")
                Dim feedInfo As FeedInfo
                For Each feedInfo In feedInfoCollection
                    Dim row As DataRow
                    row = discovereddata.NewRow()
                    ' The URL, title and content type are HTML-encoded before binding; FeedType is
                    ' only upper-cased.
                    row.Item("FeedUrl") = HttpUtility.HtmlEncode(Convert.ToString(feedInfo.FeedUrl, CultureInfo.InvariantCulture))
                    row.Item("FeedType") = feedInfo.FeedType.ToString.ToUpper
                    row.Item("FeedTitle") = HttpUtility.HtmlEncode(Convert.ToString(feedInfo.FeedTitle, CultureInfo.InvariantCulture))
                    row.Item("FeedContent") = HttpUtility.HtmlEncode(Convert.ToString(feedInfo.FeedContentType, CultureInfo.InvariantCulture))
                    discovereddata.Rows.Add(row)
                Next
                dgFeeds.Visible = True
                dgFeeds.DataSource = discovereddata
                dgFeeds.DataBind()
            Else
                dgFeeds.Visible = False
                lblMsg.Text = String.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM")
            End If
        End If
    End Sub

    Private Sub dgFeeds_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        ' Header and footer rows are left alone, so only data rows get styled.
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(0).Text = e.Item.Cells(0).Text.Replace("/", "/ ")
            e.Item.Cells(0).Text = e.Item.Cells(0).Text.Replace("/ / ", "//")
            e.Item.Cells(0).Width = Unit.Percentage(50)
            e.Item.Cells(0).BackColor = Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(5)
            e.Item.Cells(1).ForeColor = Color.Red
            e.Item.Cells(2).Width = Unit.Percentage(20)
            e.Item.Cells(2).ForeColor = Color.Blue
            ' Only spaces are added here, without the "//" repair used for the first cell.
            e.Item.Cells(3).Text = e.Item.Cells(3).Text.Replace("/", "/ ")
            e.Item.Cells(3).Width = Unit.Percentage(10)
            e.Item.Cells(3).ForeColor = Color.Red
        End If
    End Sub
End Class
