' Tests integer parity through the lowest bit, masked with the shared field s, which holds 1.
Namespace MyTools
''' 位置運算及除錯
Public Class OddEven
    '函數
    Private Shared s As Integer = 1

    Public Shared Function IsEven(ByVal a As Integer) As Boolean
        Return (a And s) = 0
    End Function

    Public Shared Function IsOdd(ByVal a As Integer) As Boolean
        Return Not IsEven(a)
    End Function

End Class
End Namespace
