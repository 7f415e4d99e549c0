' Stand-in for WMI, which Mono lacks: GetObject("winmgmts:") gives a service whose InstancesOf
' lists the instances that HWTools reads, by object path, with serial numbers read from sysfs.
' App.vbproj builds this file into the library on machines other than Windows, where it comes
' before Visual Basic's own GetObject; any other moniker is handed on to that one. The
' environment variable MYTOOLS_SYSFS names a folder to read in place of /sys.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace MyTools
Friend Module WmiStandIn

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName = "winmgmts:" Then Return New WmiService()
        Return Interaction.GetObject(PathName, [Class])
    End Function

    Friend Class WmiService
        Public Function InstancesOf(ByVal className As String) As WmiInstances
            Dim sysRoot As String = Environment.GetEnvironmentVariable("MYTOOLS_SYSFS")
            If String.IsNullOrEmpty(sysRoot) Then sysRoot = "/sys"
            Dim found As New WmiInstances
            Select Case className
                Case "Win32_PhysicalMedia"
                    ' Disks are numbered in name order, as PHYSICALDRIVE0, 1, ...
                    Dim blockDir As String = Path.Combine(sysRoot, "block")
                    Dim disks As New List(Of String)
                    If Directory.Exists(blockDir) Then
                        For Each disk As String In Directory.GetDirectories(blockDir)
                            If Directory.Exists(Path.Combine(disk, "device")) Then disks.Add(disk)
                        Next
                    End If
                    disks.Sort(StringComparer.Ordinal)
                    For i As Integer = 0 To disks.Count - 1
                        found.Add(className & ".Tag=""\\\\.\\PHYSICALDRIVE" & i & """", ReadText(Path.Combine(disks(i), "device", "serial")))
                    Next
                Case "Win32_BaseBoard"
                    found.Add(className & ".Tag=""Base Board""", ReadText(Path.Combine(sysRoot, "class", "dmi", "id", "board_serial")))
            End Select
            Return found
        End Function

        Private Shared Function ReadText(ByVal file As String) As String
            If IO.File.Exists(file) Then Return IO.File.ReadAllText(file)
            Return ""
        End Function
    End Class

    Friend Class WmiInstances
        Private ReadOnly instances As New Dictionary(Of String, WmiInstance)(StringComparer.OrdinalIgnoreCase)

        Friend Sub Add(ByVal objectPath As String, ByVal serial As String)
            instances(objectPath) = New WmiInstance With {.SerialNumber = serial}
        End Sub

        Default Public ReadOnly Property Item(ByVal objectPath As String) As WmiInstance
            Get
                If Not instances.ContainsKey(objectPath) Then Throw New COMException("Not found", &H80041002)
                Return instances(objectPath)
            End Get
        End Property
    End Class

    Friend Class WmiInstance
        Public Property SerialNumber As String
    End Class

End Module
End Namespace
