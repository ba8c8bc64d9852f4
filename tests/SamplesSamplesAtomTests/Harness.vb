Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI

' Builds a page as a request would: its controls created, an HttpContext with a session around it.
Friend Module Harness

    Friend ReadOnly Strings As New ResourceManager("Samples.SamplesResource", GetType(Samples.Samples.Atom.AtomLoad).Assembly)
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly

    Sub New()
        ' Outside a web server, System.Web reads its configuration from the application's own
        ' folder and virtual root: name them, as a host would.
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
    End Sub

    Friend Function NewPage(ByVal pageType As Type) As Page
        Dim context As New HttpContext(New HttpRequest("", "http://127.0.0.1:8081/page.aspx", ""), New HttpResponse(New StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = context
        Dim page As Page = CType(Activator.CreateInstance(pageType), Page)
        ' The fields of the page's controls (for WithEvents, their backing fields "_name").
        For Each field As FieldInfo In pageType.GetFields(Members)
            If GetType(Control).IsAssignableFrom(field.FieldType) Then field.SetValue(page, Activator.CreateInstance(field.FieldType))
        Next
        Return page
    End Function

    Friend Function Ctl(Of T)(ByVal page As Page, ByVal name As String) As T
        Dim field As FieldInfo = If(page.GetType().GetField("_" & name, Members), page.GetType().GetField(name, Members))
        Return CType(field.GetValue(page), T)
    End Function

    Friend Function Run(ByVal page As Page, ByVal method As String, ByVal ParamArray args() As Object) As Object
        Return page.GetType().GetMethod(method, Members).Invoke(page, args)
    End Function

    ' The rows of a grid's table as "Elements|Attributes|Value".
    Friend Function Rows(ByVal table As Data.DataTable) As String()
        Return table.Rows.Cast(Of Data.DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

End Module
