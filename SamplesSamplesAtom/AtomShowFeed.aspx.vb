Imports Web20Tools.Feed.Atom

Public Class AtomShowFeed
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        License.LoadLicense()
        Response.ContentType = "application/xml"

        If Not IsPostBack AndAlso Session("AtomFeed") IsNot Nothing Then

            Try
                Dim feed As AtomFeed = CType(Session("AtomFeed"), AtomFeed)

                Select Case feed.GetType().Name
                    Case "AtomFeed10"
                        Dim feed10 As AtomFeed10 = feed
                        feed10.Save(Response.OutputStream)

                    Case "AtomFeed03"
                        Dim feed03 As AtomFeed03 = feed
                        feed03.Save(Response.OutputStream)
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
