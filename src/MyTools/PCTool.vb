' Lists folder contents as indented text, checks for and ends processes, reads a MAC address from
' nbtstat output, reads and writes text files, sets registry values, and reads network, disk and
' board details. GetFilesData and GetDirectoryData call each other. The first prints a folder's
' files and hands its subfolders to the second. The second prints each subfolder name and, while
' depth allows, hands that subfolder back to the first one level deeper. Every public member is
' Shared and keeps no state between calls, while the private members read WMI through late binding
' and print adapter details to the console.
Imports System

Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports System.IO



Imports System.Web.UI
Imports System.Data
Imports System.Text
Imports System.Net.Mail
Imports System.Net.NetworkInformation

Imports ToolsFun.CN2Pinyin
Imports MyDBTools


Namespace MyTools

Public Class PCTool

#Region " 取得某目錄下的所有檔案資料 檔案遞迴 "
    ''' <summary>
    ''' 取得某目錄下的所有檔案資料 檔案遞迴
    ''' </summary>
    ''' <param name="parDirPath">目錄路徑</param>
    ''' <param name="parExtension">檔案擴展名</param>
    ''' <param name="parDT">輸出DataTable對象</param>
    ''' <param name="parEmptyTxt">前面空白字串</param>
    ''' <param name="parShowDataType">是否要顯示類型</param>
    ''' <param name="parTxt">輸出文字串</param>
    ''' <param name="parMaxLevel">遞迴回圈深度 缺省為2</param>
    ''' <param name="parCurrentLevel">目前位置</param>
    Public Shared Function GetFilesData(ByVal parDirPath As String, _
                                 Optional ByVal parExtension As String = Nothing, _
                                 Optional ByRef parDT As DataTable = Nothing, _
                                 Optional ByVal parEmptyTxt As String = "", _
                                 Optional ByVal parShowDataType As String = "0", _
                                 Optional ByVal parMaxLevel As Integer = 2, _
                                 Optional ByVal parCurrentLevel As Integer = 0, _
                                 Optional ByRef parTxt As String = Nothing, _
                                 Optional ByVal parSplitFlag As String = vbCrLf) As String

        ' The result is built by concatenation, so a missing folder yields an empty string rather
        ' than an error.
        Dim strTXT As String = ""

        If Directory.Exists(parDirPath) Then

            Dim objDirInfo As DirectoryInfo = New DirectoryInfo(parDirPath)

            Dim HasDirectory As Boolean = False

            For Each fsInfo As FileSystemInfo In objDirInfo.GetFileSystemInfos
                ' GetFileSystemInfos returns files and folders together, and anything that is not
                ' a FileInfo is treated as a folder, so files are written first and folders are
                ' left for the pass below.
                If fsInfo.GetType Is GetType(FileInfo) Then

                    ' Each file line is the current indent, then the name, then the separator.
                    strTXT = strTXT & parEmptyTxt & fsInfo.Name & parSplitFlag
                Else
                    ' Set when at least one subfolder exists. It only decides whether the folder
                    ' pass below runs.
                    HasDirectory = True

                End If

            Next

            ' With parMaxLevel of zero or less, subfolders are not listed at all. The level is
            ' passed on unchanged and GetDirectoryData does the increment. For example, with the
            ' default 2 starting at level 0, root files print plain and each subfolder [A]
            ' follows. A's files and subfolders then carry one indent, and the files of A's
            ' subfolder B carry two. B's own subfolders are named but not opened, because 2 > 2
            ' fails.
            If parMaxLevel > 0 Then
                If HasDirectory = True Then

                    HasDirectory = False

                    strTXT = strTXT & GetDirectoryData(objDirInfo.FullName, Nothing, Nothing, parEmptyTxt, "0", parMaxLevel, parCurrentLevel, Nothing, parSplitFlag)

                End If
            End If

        End If

        Return strTXT
    End Function

#End Region

#Region " 取得某目錄及目下包含的子目錄資料 目錄遞迴"
    ''' <summary>
    ''' 取得某目錄及目下包含的子目錄資料 目錄遞迴
    ''' </summary>
    ''' <param name="parDirPath">目錄路徑</param>
    ''' <param name="parExtension">檔案擴展名</param>
    ''' <param name="parDT">輸出DataTable對象</param>
    ''' <param name="parEmptyTxt">前面空白字串</param>
    ''' <param name="parShowDataType">是否要顯示類型</param>
    ''' <param name="parTxt">輸出文字串</param>
    ''' <param name="parMaxLevel">遞迴回圈深度 缺省為0</param>
    ''' <param name="parCurrentLevel">目前位置</param>
    Public Shared Function GetDirectoryData(ByVal parDirPath As String, _
                                 Optional ByVal parExtension As String = Nothing, _
                                 Optional ByRef parDT As DataTable = Nothing, _
                                 Optional ByVal parEmptyTxt As String = "", _
                                 Optional ByVal parShowDataType As String = "0", _
                                 Optional ByVal parMaxLevel As Integer = 0, _
                                 Optional ByVal parCurrentLevel As Integer = 0, _
                                 Optional ByRef parTxt As String = Nothing, _
                                 Optional ByVal parSplitFlag As String = vbCrLf) As String

        ' Called directly with its default parMaxLevel of 0, it returns only the names of the
        ' immediate subfolders, since 0 > 0 fails.
        Dim strTXT As String = ""

        If Directory.Exists(parDirPath) Then

            Dim objDirInfo As DirectoryInfo = New DirectoryInfo(parDirPath)

            For Each dirInfo As DirectoryInfo In objDirInfo.GetDirectories()

                ' Folder names are wrapped in square brackets so they can be told apart from file
                ' names in the output.
                strTXT = strTXT & parEmptyTxt & "[" & dirInfo.Name & "]" & parSplitFlag

                If parMaxLevel > parCurrentLevel Then
                    ' The indent grows by one full-width space per level and the level by one, and
                    ' that growing level is what stops the recursion.
                    strTXT = strTXT & GetFilesData(dirInfo.FullName, Nothing, Nothing, parEmptyTxt & "　", "0", parMaxLevel, parCurrentLevel + 1, Nothing, parSplitFlag)
                End If

            Next

        End If

        Return strTXT
    End Function

#End Region

#Region " 檢查某程序是否存在 "
    ''' ----------------------------------------------------------------------------- 
    ''' <summary> 
    ''' 檢查某程序是否存在 
    ''' </summary> 
    ''' <param name="Str_ProcessName">程序名稱,例記事本程序,檢查程序名稱是否為notepad</param> 
    ''' ----------------------------------------------------------------------------- 
    Public Shared Function InProcess(ByVal Str_ProcessName As String) As Boolean
        ' The name comparison ignores case, and ProcessName carries no ".exe", so callers pass a
        ' bare name such as "notepad".
        Dim Arr_Process() As Process = Process.GetProcesses '得到所有程序,放在集合數組中 
        InProcess = False
        For Each aProcess As Process In Arr_Process
            If aProcess.ProcessName.ToLower = Str_ProcessName.ToLower Then
                InProcess = True
                ' Returns True on the first match, and False when the loop finds none.
                Exit Function
            End If
        Next

    End Function
#End Region

#Region " 關閉同類進程 "
    ''' ----------------------------------------------------------------------------- 
    ''' <summary> 
    ''' 關閉同類進程 
    ''' </summary> 
    ''' <param name="Str_ProcessName">程序名稱,例記事本程序,檢查程序名稱是否為notepad</param> 
    ''' ----------------------------------------------------------------------------- 
    Public Shared Sub KillProcess(ByVal Str_ProcessName As String)
        Dim Arr_Process() As Process = Process.GetProcesses
        Dim Process_Tmp As Process = Nothing
        Try
            ' Every matching process is killed, not just the first.
            For Each Process_Tmp In Arr_Process
                If Process_Tmp.ProcessName.ToLower = Str_ProcessName.ToLower Then
                    Process_Tmp.Kill()
                End If
            Next
        Catch Ex As Exception
            ' If a Kill fails, the process current at the failure is disposed and the exception is
            ' rethrown, so later matches in the list are left running.
            If Not Process_Tmp Is Nothing Then Process_Tmp.Dispose()
            Throw
        End Try
    End Sub
#End Region

#Region " 查找指定IP（IPv4）的機器名的MAC地址 "
    ''' -------------------------------------------------- 
    ''' <summary> 
    ''' 查找指定IP（IPv4）的機器名的MAC地址 
    ''' </summary> 
    ''' <param name="parIP">IP地址</param> 
    ''' -------------------------------------------------- 
    Public Shared Function GetClientMacAddr(ByVal parIP As String) As String
        GetClientMacAddr = ""
        ' A Nothing IP skips this check. Any other value containing characters besides letters,
        ' digits, dot, hyphen or underscore returns an empty string before nbtstat is started.
        If parIP IsNot Nothing AndAlso Not Regex.IsMatch(parIP, "^[A-Za-z0-9.\-_]*$") Then Return ""
        Dim psi As New System.Diagnostics.ProcessStartInfo
        '此 Process 類提供了一種訪問系統上運行的進程的方法。
        '用來啟動和停止系統進程
        Dim nbtstat As Process
        '正規表達式取內容
        '-A 後面可以跟IP 也可以跟機器名nbtstat   -A 192.168.1.9
        psi.FileName = "nbtstat" ' 獲取或設置要啟動的進程的應用程序或文檔。
        psi.RedirectStandardInput = False
        ' Output is redirected so it can be parsed, and UseShellExecute must be False for
        ' redirection to work.
        psi.RedirectStandardOutput = True
        psi.Arguments = "-A " + parIP 'IP地址 
        psi.UseShellExecute = False
        nbtstat = Process.Start(psi)
        ' The whole output is read before WaitForExit, because waiting first could block if
        ' nbtstat fills the output pipe.
        GetClientMacAddr = nbtstat.StandardOutput.ReadToEnd
        nbtstat.WaitForExit()
        nbtstat.Dispose()
        ' Line breaks and tabs are removed so the output becomes one line that the pattern below
        ' can scan.
        GetClientMacAddr = GetClientMacAddr.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")

        ' The lazy key group runs from after "MAC Address =" up to the " __MAC" sentinel appended
        ' to the text, so it captures everything from that point to the end of the output. For
        ' example, "...MAC Address = X" yields "X".
        Dim objRegex As Regex = New Regex("MAC[ ]{0,}Address[ ]{0,}=[ ]{0,}(?<key>((.)*?)) __MAC")
        Dim m As Match = objRegex.Match(GetClientMacAddr + " __MAC")
        If (m.Success) Then
            Return m.Groups("key").Value
        Else
            ' Without a MAC match, the literal "Host not found" in the output becomes a readable
            ' message, and any other output gives an empty string.
            objRegex = New Regex("Host not found")
            m = objRegex.Match(GetClientMacAddr)
            If (m.Success) Then Return "Host not found!" Else Return ""

        End If
    End Function
#End Region

#Region " 讀操作 "

    Public Shared Function ReadFromTextFile(ByVal parFilePath As String) As String

        Dim fs As StreamReader = Nothing
        Try
            ' File.OpenText reads the file as UTF-8 and detects a byte order mark.
            fs = File.OpenText(parFilePath)
            Dim r As String = fs.ReadToEnd()
            Return r
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the original message, not the
            ' original exception type.
            Throw New Exception(ex.Message)
        Finally
            If Not fs Is Nothing Then
                ' The reader is closed on both the success and the failure path.
                fs.Close()
            End If
        End Try

    End Function
#End Region

#Region " 寫出文字文件 "
    ''' <summary>
    ''' 寫出文字文件
    ''' </summary>
    ''' <param name="parText">文字內容</param>
    ''' <param name="parFileName">檔案名稱</param>
    ''' <param name="parFileDir">檔案目錄,不寫的話默認為相對網路程序正確路徑</param>
    Public Shared Sub WriteToFile(ByVal parText As String, ByVal parFileName As String, Optional ByVal parFileDir As String = Nothing)
        Try
            Dim writer As StreamWriter
            Try
                ' In VB a string compared with Nothing is compared with "", so an empty folder
                ' argument also takes the web-path branch. That branch maps the folder through
                ' HttpContext.Current and so only works inside an HTTP request.
                If parFileDir <> Nothing Then
                    ' A trailing backslash is added so the folder and file name join correctly,
                    ' and the folder is created if it is missing.
                    If Right(Trim(parFileDir), 1) <> "\" Then
                        parFileDir = parFileDir & "\"
                    End If
                    If Not (Directory.Exists(parFileDir)) Then
                        Directory.CreateDirectory(parFileDir)
                    End If
                Else
                    '取得網路路徑
                    parFileDir = System.Web.HttpContext.Current.Server.MapPath(".")
                    If Right(Trim(parFileDir), 1) <> "\" Then
                        parFileDir = parFileDir & "\"
                    End If

                End If

                ' ".txt" is always appended to the name, and an existing file is overwritten
                ' rather than appended to. The text is written in the system's default ANSI code
                ' page.
                writer = New System.IO.StreamWriter(parFileDir & parFileName & ".txt", False, System.Text.Encoding.Default)
                writer.Write(parText)
                writer.Close()
                writer = Nothing
            Catch ex As Exception
                Throw ex
            End Try

        Finally
        End Try
    End Sub
#End Region

#Region " 修改註冊表 "
    Public Shared Sub EditRegistry(ByVal parPath As String, ByVal parValName As String, ByVal parVal As String)
        ' Registry.SetValue takes a full key path starting with a root name such as
        ' HKEY_CURRENT_USER and creates the key if it is missing; this overload stores a string
        ' value.
        Microsoft.Win32.Registry.SetValue( _
            parPath, _
            parValName, _
            parVal, _
            Microsoft.Win32.RegistryValueKind.String _
        )
    End Sub
    Public Shared Sub EditRegistry(ByVal parPath As String, ByVal parValName As String, ByVal parVal() As String)
        ' The same call stores the array as a multi-string value.
        Microsoft.Win32.Registry.SetValue( _
            parPath, _
            parValName, _
            parVal, _
            Microsoft.Win32.RegistryValueKind.MultiString _
        )
    End Sub
    Public Shared Sub EditRegistry(ByVal parPath As String, ByVal parValName As String, ByVal parVal As Integer)
        ' The same call stores the number as a 32-bit DWORD.
        Microsoft.Win32.Registry.SetValue( _
            parPath, _
            parValName, _
            parVal, _
            Microsoft.Win32.RegistryValueKind.DWord _
        )
    End Sub

    Public Shared Sub EditRegistry()

    End Sub
    
#End Region

    ''' <summary>
    ''' Prints the host and domain name to the console. For each adapter it then prints the
    ''' description underlined by "=" of the same length, followed by the type, physical address and
    ''' the receive-only and multicast flags.
    ''' </summary>
    Private Sub GetPCInfor()
        Dim computerProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Console.WriteLine("Interface information for {0}.{1}", _
         computerProperties.HostName, computerProperties.DomainName)

        For Each adapter As NetworkInterface In nics
            Dim properties As IPInterfaceProperties = adapter.GetIPProperties()
            Console.WriteLine(adapter.Description)
            Console.WriteLine(String.Empty.PadLeft(adapter.Description.Length, "="c))
            Console.WriteLine("  Interface type .......................... : {0}", adapter.NetworkInterfaceType)
            Console.WriteLine("  Physical Address ........................ : {0}", adapter.GetPhysicalAddress().ToString())
            Console.WriteLine("  Is receive only.......................... : {0}", adapter.IsReceiveOnly)
            Console.WriteLine("  Multicast................................ : {0}", adapter.SupportsMulticast)

        Next
    End Sub


    '+++++++++++++-+++++++++++++++++++++++++++++++++++++++++++
    Private Function Get_PscDrv_SNo(ByVal DrvIdx As Byte) As String
        ' Untyped variables make the WMI calls late-bound, so they are resolved at run time.
        Dim objWMIService, objItems
        Dim DrvWMIPath As String
        ' GetObject("winmgmts:") connects to the local WMI service.
        objWMIService = GetObject("winmgmts:")
        DrvWMIPath = "Win32_PhysicalMedia"
        objItems = objWMIService.InstancesOf(DrvWMIPath)
        ' The object path selects the physical drive by its Tag, with backslashes doubled as WMI
        ' path escaping. For example, DrvIdx 0 gives Tag="\\\\.\\PHYSICALDRIVE0", meaning
        ' \\.\PHYSICALDRIVE0.
        DrvWMIPath = DrvWMIPath & ".Tag=" & Chr(34) & "\\\\.\\PHYSICALDRIVE" & DrvIdx & Chr(34)
        ' The drive's SerialNumber is returned with surrounding spaces trimmed.
        Return objItems.Item(DrvWMIPath).SerialNumber.ToString.Trim
    End Function
    Private Function Get_MB_SNo() As String
        '獲取主板序列號
        Dim objWMIService, objItems
        Dim DrvWMIPath As String
        objWMIService = GetObject("winmgmts:")
        DrvWMIPath = "Win32_BaseBoard"
        objItems = objWMIService.InstancesOf(DrvWMIPath)
        ' The board instance is picked by its Tag of "Base Board", the same keyed lookup used for
        ' drives above.
        DrvWMIPath = DrvWMIPath & ".Tag=" & Chr(34) & "Base Board" & Chr(34)
        Return objItems.Item(DrvWMIPath).SerialNumber.ToString.Trim
    End Function
    '+++++++++++++-+++++++++++++++++++++++++++++++++++++++++++

End Class
End Namespace
