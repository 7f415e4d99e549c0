''' <summary>
''' Checks EncryptTool's hashing, string encryption and Base64 helpers against fixed values and
''' round trips. The MD5 cases expect the digest of "abc" as upper-case hex from the shared methods
''' and as lower-case hex from GetMD5. GetMd5Str is expected to return the sixteen characters that
''' follow the first eight of that digest, "3CD24FB0D6963F7D". EncryptString must give the same
''' cipher text twice for one input, while the AES pair is only checked to round-trip. Base64 works
''' in the named encoding, so "big5" and "utf-8" give different text, and malformed input raises
''' FormatException.
''' </summary>
Public Class EncryptToolTests

    <Fact>
    Public Sub Md5AndSha1_HashAndCheck()
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", EncryptTool.EncodeMD5("abc"))
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", EncryptTool.EncodeMD5("abc", EncryptTool.EncrptyType.SHA1))
        Assert.True(EncryptTool.DecodeMD5("900150983CD24FB0D6963F7D28E17F72", "abc"))
        Assert.False(EncryptTool.DecodeMD5("900150983CD24FB0D6963F7D28E17F72", "abd"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", New EncryptTool().GetMD5("abc", "utf-8"))
        Assert.Equal("3CD24FB0D6963F7D", EncryptTool.GetMd5Str("abc"))
    End Sub

    <Fact>
    Public Sub Rc2_RoundTrip()
        Dim secret As String = EncryptTool.EncryptString("機密 text")
        Assert.NotEqual("機密 text", secret)
        Assert.Equal("機密 text", EncryptTool.DecryptString(secret))
        Assert.Equal(secret, EncryptTool.EncryptString("機密 text"))
    End Sub

    <Fact>
    Public Sub Base64_InTheChosenEncoding()
        Dim tool As New EncryptTool
        Assert.Equal("5Lit5paH", tool.EncodeBase64("utf-8", "中文"))
        Assert.Equal("中文", tool.DecodeBase64("utf-8", "5Lit5paH"))
        Assert.Equal("pKQ=", tool.EncodeBase64("big5", "中"))
        Assert.Throws(Of FormatException)(Function() tool.DecodeBase64("utf-8", "not base64!"))
    End Sub

    <Fact>
    Public Sub Aes_RoundTrip()
        Dim tool As New EncryptTool
        Dim secret As String = tool.EncryptDataByAES("hello 世界")
        Assert.NotEqual("hello 世界", secret)
        Assert.Equal("hello 世界", tool.DecryptDataByAES(secret))
    End Sub

End Class
