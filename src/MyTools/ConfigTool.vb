' Reads appSettings entries of the running application's configuration through
' ConfigurationManager. Both GetAppSettingVal overloads return the value stored under the key, or
' Nothing when the key is absent. The first overload returns an empty string for an empty or
' Nothing key instead of looking it up. GetAllAppSettings returns the whole collection.
Imports System.Configuration

Namespace MyTools
Public Class ConfigTool

    ''' <summary>
    ''' 取出組態檔的AppSetting鍵值設定(只能取出同一層)
    ''' </summary>
    ''' <param name="parKeyName">鍵值名稱</param>
    ''' <param name="parConfigType">組態類別</param>
    Public Shared Function GetAppSettingVal(ByVal parKeyName As String, Optional ByVal parConfigType As ConfigType = ConfigType.WebConfig) As String
        Dim tmpRet As String = ""
        If parKeyName <> Nothing Then
            tmpRet = ConfigurationManager.AppSettings.Item(parKeyName)
        End If
        Return tmpRet
    End Function

    ''' <summary>
    ''' 取出組態檔的AppSetting鍵值設定(可取出各層資料)
    ''' </summary>
    ''' <param name="parKeyName">鍵值名稱</param>
    ''' <param name="parConfigPath">組態檔路徑(httppath 或 網站物理位置路徑)</param>
    Public Shared Function GetAppSettingVal(ByVal parKeyName As String, ByVal parConfigPath As String) As String
        Return ConfigurationManager.AppSettings.Item(parKeyName)
    End Function

    ''' <summary>
    ''' 取出組態檔的AppSetting所有鍵值設定(只能取出同一層)
    ''' </summary>
    Public Shared Function GetAllAppSettings() As Specialized.NameValueCollection
        Dim tmpRet As Specialized.NameValueCollection = ConfigurationManager.AppSettings()
        Return tmpRet
    End Function

#Region "Join Class"
    ''' <summary>
    ''' 組態檔類型
    ''' </summary>
    Enum ConfigType
        WebConfig
        WinConfig
    End Enum
#End Region

End Class
End Namespace
