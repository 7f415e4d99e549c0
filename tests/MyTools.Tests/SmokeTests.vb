Public Class SmokeTests
    <Fact>
    Public Sub OddEvenWorks()
        Assert.True(OddEven.IsEven(4))
    End Sub
End Class
