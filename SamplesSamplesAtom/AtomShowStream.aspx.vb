Imports Web20Tools.Feed.Atom
Public Class AtomShowStream
    Inherits System.Web.UI.Page

    '-------------------------------------------------------------------------
    ' We see if the page is loading for the first time and then if Request has
    ' an http or https url, we load the feed, cast it appropriately by its AtomVersion 
    ' and use Save() to send the feed to the client.
    '-------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
       
        License.LoadLicense()
        Response.ContentType = "application/xml"

        Dim feedUri As Uri = Nothing
        If Not IsPostBack AndAlso Request.QueryString("url") IsNot Nothing AndAlso Uri.TryCreate(Request.QueryString("url"), UriKind.Absolute, feedUri) AndAlso (feedUri.Scheme = Uri.UriSchemeHttp OrElse feedUri.Scheme = Uri.UriSchemeHttps) Then

            Try

                Dim feed As AtomFeed = AtomFeed.Load(Request.QueryString("url"))

                Select Case feed.Version
                    Case AtomVersion.Atom03, AtomVersion.AtomDraft0201
                        Dim feed03 As AtomFeed03 = feed
                        feed03.Save(Response.OutputStream)

                    Case AtomVersion.Atom10
                        Dim feed10 As AtomFeed10 = feed
                        feed10.Save(Response.OutputStream)
                End Select
            Catch ex As Exception
                Response.Write(ex.Message)
            End Try
        End If
    End Sub
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    '------------------------------------------------------------------------------
    ' Required method for Designer support - do not modify 
    ' the contents of this method with the code editor.
    '------------------------------------------------------------------------------
    Private Sub InitializeComponent()
        AddHandler Me.Load, AddressOf Me.Page_Load
    End Sub

End Class
