' Copies property values from one object to another through reflection. It either matches property
' names across two property lists or reuses one list on both objects. Neither method keeps state,
' and errors from reflection are rethrown unchanged.
Imports System.Reflection

Namespace MyTools
Public Class PropertyHandler

    ''' <summary>
    ''' 從fromFields複製資料到toFields
    ''' </summary>
    ''' <param name="toRecord">複製到此Record</param>
    Public Shared Sub SetProperties(ByVal fromFields() As PropertyInfo, ByVal toFields() As PropertyInfo, ByVal fromRecord As Object, ByVal toRecord As Object)


        Dim fromField As PropertyInfo = Nothing
        Dim toField As PropertyInfo = Nothing


        Try


            ' A Nothing list on either side leaves toRecord untouched.
            If fromFields Is Nothing Then Exit Sub
            If toFields Is Nothing Then Exit Sub

            For intIdx01 As Integer = 0 To fromFields.Length - 1

                fromField = fromFields(intIdx01)
                For intIdx02 As Integer = 0 To toFields.Length - 1

                    toField = toFields(intIdx02)

                    ' Each source property takes the first target property with the same name,
                    ' compared case-sensitively, and source names with no match are skipped.
                    If fromField.Name <> toField.Name Then

                        Continue For

                    End If

                    ' Matching names with incompatible types make SetValue throw.
                    toField.SetValue(toRecord, fromField.GetValue(fromRecord, Nothing), Nothing)

                    Exit For

                Next
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' 從fromFields複製資料到toRecord中相同名稱的Field
    ''' </summary>
    ''' <param name="fromFields">欲複製資料的Field資訊</param>
    ''' <param name="fromRecord">資料來源Record</param>
    ''' <param name="toRecord">資料複製到此Record</param>
    Public Shared Sub SetProperties(ByVal fromFields() As PropertyInfo, ByVal fromRecord As Object, ByVal toRecord As Object)

        Dim fromField As PropertyInfo = Nothing

        Try

            If fromFields Is Nothing Then Exit Sub

            For intIdx As Integer = 0 To fromFields.Length - 1

                fromField = fromFields(intIdx)
                ' The same PropertyInfo both reads fromRecord and writes toRecord, so both objects
                ' must be of the type that declares these properties.
                fromField.SetValue(toRecord, fromField.GetValue(fromRecord, Nothing), Nothing)

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
End Namespace
