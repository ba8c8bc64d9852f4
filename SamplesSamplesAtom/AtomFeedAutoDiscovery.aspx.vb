Imports System.Data
Imports System.Web.UI.WebControls

Public Class AtomFeedAutoDiscovery
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtSiteURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDiscover As System.Web.UI.WebControls.Button
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents dgFeeds As System.Web.UI.WebControls.DataGrid
    Protected hlViewError As System.Web.UI.WebControls.HyperLink
    Protected lblError As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Loads display strings by key from the assembly's embedded resource set, so every message and
    ''' label text below comes from there.
    ''' </summary>
    Private stringManager As New Resources.ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly)

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()
        AddHandler btnDiscover.Click, AddressOf btnDiscover_Click
        AddHandler dgFeeds.ItemDataBound, AddressOf dgFeeds_ItemDataBound
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

    ''' <summary>
    ''' Event handlers must be wired before the base OnInit runs, so that the Load event raised
    ''' later reaches Page_Load.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

#End Region

    ''' <summary>
    ''' Runs only on the first request: it pre-fills a sample site address and attaches client-side
    ''' handlers to the button and the error link. Postbacks skip all of it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (Not IsPostBack) Then

            dgFeeds.Visible = True
            txtSiteURL.Text = "http://news.google.com"

            If (dgFeeds.Visible) Then
                ' The client script's return value decides whether the browser submits the form,
                ' so a blank address can be stopped before reaching the server.
                btnDiscover.Attributes.Add("OnClick", "return checkForBlank();")
            End If
            hlViewError.Attributes.Add("OnClick", "return ShowError();")
        End If
    End Sub

    ''' <summary>
    ''' Discovers Atom feeds for the entered site and shows them in the grid. On failure it hides
    ''' the grid and sets a message plus an error link with its text.
    ''' </summary>
    Private Sub btnDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Get the feed information.
        Dim feedInfoCollection As Web20Tools.Feed.Crawler.FeedInfoCollection = Nothing
        Dim dataTableFeeds As New DataTable
        dataTableFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture
        ' Binds an empty table up front so the grid has a data source even when discovery fails
        ' and the later binding is skipped.
        dgFeeds.DataSource = dataTableFeeds

        lblMsg.Text = String.Empty

        Try
            ' The license must load before discovery. Its two license exception types are caught
            ' separately below.
            License.LoadLicense()
            If Not txtSiteURL.Text.ToUpper.StartsWith("http://".ToUpper) AndAlso Not txtSiteURL.Text.ToUpper.StartsWith("https://".ToUpper) Then
                txtSiteURL.Text = "http://" & txtSiteURL.Text
            End If
            ' A malformed address makes the Uri constructor throw, which lands in the general
            ' catch below.
            feedInfoCollection = Web20Tools.Feed.Atom.AtomFeed.Discover(New Uri(txtSiteURL.Text))
            ' Clears any error link and text left from an earlier attempt before checking the
            ' result.
            hlViewError.Text = stringManager.GetString("strBlank")
            hlViewError.NavigateUrl = stringManager.GetString("strBlank")
            lblError.Text = stringManager.GetString("strBlank")
            If (feedInfoCollection Is Nothing) Then
                lblMsg.Text = stringManager.GetString("strUnable")
                dgFeeds.Visible = False
                hlViewError.Text = stringManager.GetString("strViewError")
                hlViewError.NavigateUrl = "#"
                lblError.Text = stringManager.GetString("strUnable")
            End If
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseException
            dgFeeds.Visible = False
            lblMsg.Text = stringManager.GetString("strLicenseException")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As Web20Tools.ExceptionFramework.InvalidLicenseInfoException
            dgFeeds.Visible = False
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message
        Catch ex As Exception
            dgFeeds.Visible = False
            lblMsg.Text = String.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM")
            hlViewError.Text = stringManager.GetString("strViewError")
            hlViewError.NavigateUrl = "#"
            lblError.Text = ex.Message

        End Try
        ' If Discover threw, the collection is still Nothing and nothing is bound. An empty
        ' collection instead gets the "no feed" message.
        If Not feedInfoCollection Is Nothing Then
            If feedInfoCollection.Count > 0 Then
                ' Create datatable.
                Dim dtDiscoveredFeeds As New DataTable()
                dtDiscoveredFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture
                dtDiscoveredFeeds.Columns.Add("FeedUrl")
                dtDiscoveredFeeds.Columns.Add("FeedType")
                dtDiscoveredFeeds.Columns.Add("FeedTitle")
                dtDiscoveredFeeds.Columns.Add("FeedContent")
                Dim feedInfo As Web20Tools.Feed.Crawler.FeedInfo
                Dim drFeed As DataRow
                For Each feedInfo In feedInfoCollection
                    drFeed = dtDiscoveredFeeds.NewRow()
                    ' Feed values are HTML-encoded before binding because the grid renders cell
                    ' text as markup.
                    drFeed("FeedUrl") = Server.HtmlEncode(Convert.ToString(feedInfo.FeedUrl))
                    drFeed("FeedType") = feedInfo.FeedType.ToString.ToUpper
                    drFeed("FeedTitle") = Server.HtmlEncode(feedInfo.FeedTitle)
                    drFeed("FeedContent") = Server.HtmlEncode(feedInfo.FeedContentType)

                    dtDiscoveredFeeds.Rows.Add(drFeed)

                Next
                dgFeeds.Visible = True
                dgFeeds.DataSource = dtDiscoveredFeeds
                dgFeeds.DataBind()
            Else
                dgFeeds.Visible = False
                lblMsg.Text = String.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Styles only data rows, not the header or footer. Cells are addressed by position, so their
    ''' order must match the grid's columns.
    ''' </summary>
    Private Sub dgFeeds_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(0).Text = e.Item.Cells(0).Text.Replace("/", "/ ")
            e.Item.Cells(0).Text = e.Item.Cells(0).Text.Replace("/ / ", "//")
            e.Item.Cells(0).Width = Unit.Percentage(50)
            e.Item.Cells(0).BackColor = System.Drawing.Color.Cornsilk
            e.Item.Cells(1).Width = Unit.Percentage(5)
            e.Item.Cells(1).ForeColor = System.Drawing.Color.Red
            e.Item.Cells(2).Width = Unit.Percentage(20)
            e.Item.Cells(2).ForeColor = System.Drawing.Color.Blue
            ' The same wrapping is applied to the fourth cell, so "application/atom+xml" shows as
            ' "application/ atom+xml".
            e.Item.Cells(3).Text = e.Item.Cells(3).Text.Replace("/", "/ ")
            e.Item.Cells(3).Width = Unit.Percentage(10)
            e.Item.Cells(3).ForeColor = System.Drawing.Color.Red
        End If
    End Sub

End Class
