Namespace MyTools
''' <summary>
''' Reads hardware serial numbers through late-bound WMI calls, so it runs only on Windows and
''' raises COM errors when the service or instance is missing.
''' </summary>
Public Class HWTools
  ''' <summary>
  ''' Drive index 0 builds the key Tag="\\\\.\\PHYSICALDRIVE0", the escaped form of
  ''' \\.\PHYSICALDRIVE0; the collection is indexed by that key and its SerialNumber is trimmed.
  ''' </summary>
  Public Shared Function Get_PscDrv_SNo(ByVal DrvIdx As Byte) As String
    Dim ObjClass As String
    Dim ObjInst As String
    Dim instances As Object
    Dim objService As Object
    objService = GetObject("winmgmts:")
    ObjClass = "Win32_PhysicalMedia"
    ObjInst = ObjClass & ".Tag=""\\\\.\\PHYSICALDRIVE" & DrvIdx & """"
    instances = objService.InstancesOf(ObjClass)
    Return instances(ObjInst).SerialNumber.ToString.Trim
  End Function

  Public Shared Function Get_MB_SNo() As String
    Dim ObjClass As String
    Dim ObjInst As String
    Dim instances As Object
    Dim objService As Object
    objService = GetObject("winmgmts:")
    ObjClass = "Win32_BaseBoard"
    ObjInst = ObjClass & ".Tag=""Base Board"""
    ' The board instance is looked up by the fixed key Tag "Base Board".
    instances = objService.InstancesOf(ObjClass)
    Return instances(ObjInst).SerialNumber.ToString.Trim
  End Function
End Class
End Namespace
