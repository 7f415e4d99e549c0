Imports System.IO
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Runs a shared method inside an ASP.NET request whose application folder is given, and keeps
''' the response body. Each request runs in an application domain of its own, since System.Web
''' takes over the configuration of the domain it runs in.
''' </summary>
Public Class WebRequest
    Inherits MarshalByRefObject

    Private Class Worker
        Inherits SimpleWorkerRequest
        Public ReadOnly Body As New MemoryStream()

        Public Sub New(ByVal appFolder As String)
            MyBase.New("/", appFolder, "default.aspx", "", TextWriter.Null)
        End Sub

        Public Overrides Function MapPath(ByVal virtualPath As String) As String
            Return Path.Combine(GetAppPathTranslated(), virtualPath.TrimStart("/"c))
        End Function

        Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
            Body.Write(data, 0, length)
        End Sub
    End Class

    Public Function Execute(ByVal appFolder As String, ByVal work As Action) As Byte()
        Dim request As New Worker(appFolder)
        HttpContext.Current = New HttpContext(request)
        work()
        HttpContext.Current.Response.Flush()
        Return request.Body.ToArray()
    End Function

    Public Shared Function Run(ByVal appFolder As String, ByVal work As Action) As Byte()
        Dim domain As AppDomain = AppDomain.CreateDomain("web", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            domain.SetData(".appPath", appFolder)
            domain.SetData(".appVPath", "/")
            domain.SetData(".appDomain", "*")
            Dim host = CType(domain.CreateInstanceAndUnwrap(GetType(WebRequest).Assembly.FullName, GetType(WebRequest).FullName), WebRequest)
            Return host.Execute(appFolder, work)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function
End Class
