Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Public Class HardwareTests

    <Fact>
    Public Sub DiskAndBoardSerials_ReadThroughWmi()
        ' Builds a small sysfs-shaped tree under a unique temp folder, so the serial lookups read
        ' known files rather than the machine's own.
        Dim sys As String = Path.Combine(Path.GetTempPath(), "mytools-sys-" & Guid.NewGuid().ToString("N"))
        For Each disk In {"sda", "sdb", "loop0"}
            Directory.CreateDirectory(Path.Combine(sys, "block", disk))
        Next
        Directory.CreateDirectory(Path.Combine(sys, "block", "sda", "device"))
        Directory.CreateDirectory(Path.Combine(sys, "block", "sdb", "device"))
        ' Only sdb gets a serial file, padded with spaces and a line feed, so index 1 must come
        ' back trimmed. Index 0 (sda, with no serial) must give an empty string, and loop0 is not
        ' counted, so index 2 throws.
        File.WriteAllText(Path.Combine(sys, "block", "sdb", "device", "serial"), "  DISK-B1  " & vbLf)
        Directory.CreateDirectory(Path.Combine(sys, "class", "dmi", "id"))
        File.WriteAllText(Path.Combine(sys, "class", "dmi", "id", "board_serial"), "BOARD-42" & vbLf)
        ' Points the lookups at this tree. The Finally block clears the variable again so later
        ' tests see the real system.
        Environment.SetEnvironmentVariable("MYTOOLS_SYSFS", sys)
        Try
            Assert.Equal("DISK-B1", HWTools.Get_PscDrv_SNo(1))
            Assert.Equal("", HWTools.Get_PscDrv_SNo(0))
            Assert.Equal("BOARD-42", HWTools.Get_MB_SNo())
            Assert.Throws(Of COMException)(Function() HWTools.Get_PscDrv_SNo(2))
        Finally
            Environment.SetEnvironmentVariable("MYTOOLS_SYSFS", Nothing)
            Directory.Delete(sys, True)
        End Try
    End Sub

    <Fact>
    Public Sub MacAddress_OfAnAddressOfThisMachine()
        Dim ip As String = "", mac As String = ""
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            For Each a In nic.GetIPProperties().UnicastAddresses
                ' Keeps the last IPv4 address on a non-loopback interface, and falls back to the
                ' first loopback address only while nothing else has been found.
                If a.Address.AddressFamily = AddressFamily.InterNetwork AndAlso (ip = "" Or nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback) Then
                    ip = a.Address.ToString()
                    mac = String.Join("-", nic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                    ' An interface with no hardware address, such as loopback, gives an empty
                    ' join, which is expected to be reported as six zero pairs.
                    If mac = "" Then mac = "00-00-00-00-00-00"
                End If
            Next
        Next
        Assert.Equal(mac, PCTool.GetClientMacAddr(ip))
        ' An unresolvable name gives this fixed text rather than an exception, and a value that is
        ' not a bare address gives an empty string.
        Assert.Equal("Host not found!", PCTool.GetClientMacAddr("no-such-host.invalid"))
        Assert.Equal("", PCTool.GetClientMacAddr("1.2.3.4; reboot"))
    End Sub

End Class
