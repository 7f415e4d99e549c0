Imports System.Net.Sockets


Namespace MyTools
''' <summary>
''' Declares no members, so there is nothing to construct or call.
''' </summary>
Public Class NetCodeTool


End Class
End Namespace
