' Builds inline script strings that load a URL into a named frame of the parent page or open it in
' a new window; nothing here writes them to the response. Each argument passes through
' JavaScriptStringEncode before it is placed inside a single-quoted JavaScript string.
Imports System.Web.UI

Namespace MyTools
Public Class ScriptTool

#Region " 子頁面與被子頁面的通訊"
    Function OpenPageInFrame(ByVal parUrl As String, ByVal parFrameName As String, ByVal parPage As Page)
        ' The script calls its own function at once, which sets the location of the parent frame
        ' named by parFrameName.
        Return "<SCRIPT>OpenPageInFrame(); function OpenPageInFrame(){parent.frames['" & System.Web.HttpUtility.JavaScriptStringEncode(parFrameName) & "'].location='" & System.Web.HttpUtility.JavaScriptStringEncode(parUrl) & "'; }</SCRIPT>"
    End Function

#End Region

#Region " 開啟新視窗 "
    Function OpenPageInWindows(ByVal parUrl As String, Optional ByVal parWindowsName As String = Nothing, Optional ByVal parResizable As String = "yes")

        ' The opened window is kept in subWin and focused. Only resizable varies; scrollbars and
        ' menubar are fixed on.
        Return "<script>subWin = window.open('" & System.Web.HttpUtility.JavaScriptStringEncode(parUrl) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(parWindowsName) & "','resizable=" & System.Web.HttpUtility.JavaScriptStringEncode(parResizable) & ", scrollbars=yes, menubar=yes, toolbar=no, status=no, location=no'); subWin.focus()</script>"

    End Function

#End Region

End Class
End Namespace
