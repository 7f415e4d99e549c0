' Maps booleans to the codes "1" for true and "2" for false; when reading back only "1" is true,
' so "2", other text or Nothing give False.
Namespace MyTools
Public Class BooleanTool

    Public Shared Function BooleanToString(ByVal parVal As Boolean) As String
        If parVal = True Then
            Return "1"
        End If
        Return "2"
    End Function


    Public Shared Function StringToBoolean(ByVal parVal As String) As Boolean
        If String.IsNullOrEmpty(parVal) = False AndAlso parVal = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
