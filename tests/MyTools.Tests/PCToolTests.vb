Imports System.IO
Imports Microsoft.Win32

Public Class PCToolTests

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "mytools-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub FolderTree_AsText()
        Dim root As String = NewFolder()
        Dim level As String = root
        ' Builds a chain four levels deep, root/a.txt, root/suba/b.txt and so on, where each level
        ' holds one file and one subfolder.
        For Each name In {"a", "b", "c", "d"}
            File.WriteAllText(Path.Combine(level, name & ".txt"), "")
            level = Path.Combine(level, "sub" & name)
            Directory.CreateDirectory(level)
        Next
        ' By default, files come before folders, folders appear in brackets, and each level is
        ' indented by one full-width space. Listing stops after three levels, so d.txt and subd do
        ' not appear.
        Assert.Equal("a.txt" & vbCrLf & "[suba]" & vbCrLf & "　b.txt" & vbCrLf & "　[subb]" & vbCrLf & "　　c.txt" & vbCrLf & "　　[subc]" & vbCrLf, PCTool.GetFilesData(root))
        ' With parMaxLevel 0, only the root's own files are listed, each followed by the chosen
        ' separator instead of a line break.
        Assert.Equal("a.txt;", PCTool.GetFilesData(root, parMaxLevel:=0, parSplitFlag:=";"))
        ' GetDirectoryData lists only folders, and here only the root's direct subfolder.
        Assert.Equal("[suba]" & vbCrLf, PCTool.GetDirectoryData(root))
        ' A missing folder gives an empty string rather than an exception.
        Assert.Equal("", PCTool.GetFilesData(Path.Combine(root, "missing")))
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub Process_FoundAndKilledByName()
        Dim name As String = "mtk" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exe As String = Path.Combine(NewFolder(), name)
        ' Copies the sleep program under a random name, so the name-based lookup and kill reach
        ' only this process.
        File.Copy("/bin/sleep", exe)
        Dim p As Process = Process.Start(exe, "60")
        Try
            ' The lookup ignores case, and a longer name does not match.
            Assert.True(PCTool.InProcess(name.ToUpper()))
            Assert.False(PCTool.InProcess(name & "x"))
            PCTool.KillProcess(name)
            Assert.True(p.WaitForExit(5000))
            Assert.False(PCTool.InProcess(name))
        Finally
            If Not p.HasExited Then p.Kill()
            Directory.Delete(Path.GetDirectoryName(exe), True)
        End Try
    End Sub

    <Fact>
    Public Sub TextFile_WrittenAndReadBack()
        Dim dir As String = Path.Combine(NewFolder(), "new")
        ' The folder does not exist yet, and the file is expected as note.txt inside it once
        ' written.
        PCTool.WriteToFile("first line" & vbCrLf & "second", "note", dir)
        Assert.Equal("first line" & vbCrLf & "second", PCTool.ReadFromTextFile(dir & "\note.txt"))
        ' A trailing backslash on the folder is accepted, and the second write replaces the first
        ' text.
        PCTool.WriteToFile("again", "note", dir & "\")
        Assert.Equal("again", PCTool.ReadFromTextFile(Path.Combine(dir, "note.txt")))
        ' A missing file raises exactly Exception, with the file name in its message.
        Dim missing = Assert.Throws(Of Exception)(Function() PCTool.ReadFromTextFile(Path.Combine(dir, "none.txt")))
        Assert.Contains("none.txt", missing.Message)
    End Sub

    <Fact>
    Public Sub TextFile_WrittenToTheWebAppFolder()
        Dim app As String = NewFolder()
        ' Without a folder argument, WriteToFile writes into the web application's folder, which
        ' Run sets to app.
        WebRequest.Run(app, AddressOf WriteWebFile)
        Assert.Equal("from the web", File.ReadAllText(Path.Combine(app, "web.txt")))
    End Sub

    ''' <summary>
    ''' Shared, so the delegate passed to Run needs no instance of this test class.
    ''' </summary>
    Public Shared Sub WriteWebFile()
        PCTool.WriteToFile("from the web", "web")
    End Sub

    <Fact>
    Public Sub Registry_StringMultiStringAndDword()
        ' A unique key under HKEY_CURRENT_USER keeps runs from sharing values, and the key is
        ' deleted at the end.
        Dim key As String = "HKEY_CURRENT_USER\Software\MyToolsTest" & Guid.NewGuid().ToString("N")
        PCTool.EditRegistry(key, "Text", "value")
        PCTool.EditRegistry(key, "Lines", New String() {"one", "two"})
        PCTool.EditRegistry(key, "Count", 42)
        ' The stored kind follows the argument type, so a string, a string array and an integer
        ' come back as the same types.
        Assert.Equal("value", Registry.GetValue(key, "Text", Nothing))
        Assert.Equal(New String() {"one", "two"}, Registry.GetValue(key, "Lines", Nothing))
        Assert.Equal(42, Registry.GetValue(key, "Count", Nothing))
        Registry.CurrentUser.DeleteSubKeyTree(key.Substring("HKEY_CURRENT_USER\".Length))
    End Sub

    <Fact>
    Public Sub GetSysVer_ReadsTheLastVersionTag()
        Dim file As String = Path.Combine(NewFolder(), "ver.txt")
        ' Only lines that begin with a bracketed tag count: the indented line is skipped, the
        ' unclosed bracket is ignored, and the last match wins.
        IO.File.WriteAllLines(file, {"notes", "[1.2.3] first build", " [skipped]", "[2.0] second", "[no close"})
        Assert.Equal("[2.0]", BaseTool.GetSysVer(file))
        Assert.Throws(Of FileNotFoundException)(Function() BaseTool.GetSysVer(file & ".missing"))
    End Sub

End Class
