' Strips tags from text by regex: either all tags, or all except those starting with a listed
' name.
Imports System.Text.RegularExpressions

Namespace MyTools
Public Class RegexToolV1

    Public Shared Function StripTags(ByVal src As String, ByVal reservedTagPool As String()) As String
        ' The lookahead tests only the text right after "<", so "</b>" survives only if the pool
        ' also holds "/b". A pool entry of "b" also keeps "<br>".
        Return Regex.Replace(src, String.Format("<(?!{0}).*?>", (String.Join("|", reservedTagPool))), String.Empty)
    End Function

    Public Function RemoveHTMLTags(strText) As String

        'HTML標記剖析                            <[^>]+>
        Dim sr As Object = New System.Text.RegularExpressions.Regex("<[^>]+>")

        Return sr.Replace(strText, "")

    End Function

End Class
End Namespace
