Imports System.Drawing

Public Class MiscToolTests

    <Fact>
    Public Sub Boolean_AsCodeAndBack()
        ' True and false are stored as the codes "1" and "2", and reading back treats Nothing as
        ' false.
        Assert.Equal("1", BooleanTool.BooleanToString(True))
        Assert.Equal("2", BooleanTool.BooleanToString(False))
        Assert.True(BooleanTool.StringToBoolean("1"))
        Assert.False(BooleanTool.StringToBoolean("2"))
        Assert.False(BooleanTool.StringToBoolean(Nothing))
    End Sub

    <Fact>
    Public Sub AppSettings_OfTheRunningProgram()
        ' Expects the running test program's configuration to hold Greeting = hello and
        ' TimeFormatType = 12. Passing "/" as the second argument gives the same value.
        Assert.Equal("hello", ConfigTool.GetAppSettingVal("Greeting"))
        Assert.Equal("hello", ConfigTool.GetAppSettingVal("Greeting", "/"))
        ' An empty key gives an empty string, while an absent key gives Nothing.
        Assert.Equal("", ConfigTool.GetAppSettingVal(""))
        Assert.Null(ConfigTool.GetAppSettingVal("NoSuchKey"))
        Assert.Equal("12", ConfigTool.GetAllAppSettings()("TimeFormatType"))
    End Sub

    <Fact>
    Public Sub Permission_FlagsFollowTheProperties()
        Dim p As New MyPermission
        p.Permission = Permissions.Create Or Permissions.Update
        Assert.True(p.IsCreatable)
        Assert.False(p.IsReadable)
        Assert.True(p.IsUpdatable)
        p.IsDeletable = True
        p.IsCreatable = False
        ' Each Is* property sets or clears one flag. Starting from Create|Update, adding Delete
        ' and dropping Create leaves Update|Delete.
        Assert.Equal(Permissions.Update Or Permissions.Delete, p.Permission)
        p.Permission = Permissions.All
        Assert.True(p.IsReadable And p.IsDeletable)
    End Sub

    <Fact>
    Public Sub HtmlTags_Stripped()
        Assert.Equal("<b>bold<br> and plain", RegexToolV1.StripTags("<b>bold</b><br> and <i>plain</i>", {"b"}))
        Assert.Equal("<p>kept</p>", RegexToolV1.StripTags("<p>kept</p>", {}))
        ' Tags with attributes are removed, but a bare "<>" in the text is left in place.
        Assert.Equal("a <> b", New RegexToolV1().RemoveHTMLTags("<p class=""x"">a <> b</p>"))
    End Sub

    <Fact>
    Public Sub Scripts_ForAFrameAndANewWindow()
        Dim tool As New ScriptTool
        ' The backslash in the URL is doubled in the expected script so that it survives inside a
        ' JavaScript string literal.
        Assert.Equal("<SCRIPT>OpenPageInFrame(); function OpenPageInFrame(){parent.frames['main'].location='a.aspx?x=1\\2'; }</SCRIPT>", tool.OpenPageInFrame("a.aspx?x=1\2", "main", Nothing))
        ' Leaving out the second argument gives an empty window name. The "no" ends up as
        ' resizable=no, while scrollbars and menubar stay yes.
        Assert.Equal("<script>subWin = window.open('b.aspx','','resizable=no, scrollbars=yes, menubar=yes, toolbar=no, status=no, location=no'); subWin.focus()</script>", tool.OpenPageInWindows("b.aspx", , "no"))
    End Sub

    <Fact>
    Public Sub FileName_SplitIntoPathNameAndExtension()
        ' The path is split at the last backslash and the name at its last dot, so "report.v2.txt"
        ' keeps "report.v2" as its name.
        Dim f As New oFile("C:\data\report.txt")
        Assert.Equal("C:\data", f.Path)
        Assert.Equal("report", f.FileName)
        Assert.Equal("txt", f.Exten)
        Assert.Equal("C:\data\report.txt", f.FullFileName)
        f = New oFile("C:\data\report.v2.txt")
        Assert.Equal("report.v2", f.FileName)
        Assert.Equal("txt", f.Exten)
        Assert.Equal("C:\data\report.v2.txt", f.FullFileName)
        ' A name with no dot makes the constructor throw IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Function() New oFile("C:\data\noext"))
    End Sub

    <Fact>
    Public Sub RocFlag_WrittenAsAGifResponse()
        ' Draws the flag inside a simulated ASP.NET request and takes the response bytes, which
        ' must start with the GIF signature.
        Dim body As Byte() = WebRequest.Run(IO.Path.GetTempPath(), AddressOf OtherTool.DrawROCFlag)
        Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(body, 0, 4))
        Using image As New Bitmap(New IO.MemoryStream(body))
            Assert.Equal(New Size(328, 220), image.Size)
            ' GIF keeps a palette, so colours are compared by their strongest channels.
            Assert.Equal("R", Channels(image.GetPixel(300, 200)))
            ' The samples expect red at the lower right, blue at the upper left, a near-white
            ' point at (82,52) and blue again at (82,90).
            Assert.Equal("B", Channels(image.GetPixel(10, 10)))
            Assert.Equal("RGB", Channels(image.GetPixel(82, 52)))
            Assert.Equal("B", Channels(image.GetPixel(82, 90)))
        End Using
    End Sub

    ''' <summary>
    ''' Names each channel above 200, so pure red gives "R", white gives "RGB" and a dark colour
    ''' gives an empty string.
    ''' </summary>
    Private Shared Function Channels(ByVal c As Color) As String
        Return If(c.R > 200, "R", "") & If(c.G > 200, "G", "") & If(c.B > 200, "B", "")
    End Function

End Class
