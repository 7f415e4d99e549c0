Imports System.Text.RegularExpressions

Namespace ToolsFun
Public Class StrFun

    ''' <summary>
    ''' The whole number that the value's text starts with, after leading blanks and an optional
    ''' sign; 0 when there is none.
    ''' </summary>
    Public Shared Function atoi(ByVal parVal As Object) As Integer
        Dim m As Match = Regex.Match(parVal & "", "^\s*[-+]?\d+")
        If m.Success Then Return CInt(m.Value)
        Return 0
    End Function

End Class
End Namespace
