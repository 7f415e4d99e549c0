Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.Security
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration

Namespace MyTools
''' <summary>
''' Gathers hash, config-section protection, RC2, Base64 and AES helpers; some members are Shared
''' and others are instance members, so the instance ones (GetMD5, EncodeBase64, DecodeBase64 and
''' the AES pair) need a New EncryptTool.
''' </summary>
Public Class EncryptTool


#Region "Md5 Method"
  ''' <summary>
  ''' Despite the name, EncrptyType.SHA1 (0) hashes with SHA1, while the default 1 and every other
  ''' integer fall to Case Else and hash with MD5; the result is FormsAuthentication's hex string.
  ''' </summary>
  Public Shared Function EncodeMD5(ByVal parTxt As String, Optional ByVal parEncrptyType As Integer = EncrptyType.MD5) As String
    Select Case parEncrptyType
      Case EncrptyType.SHA1
        parTxt = FormsAuthentication.HashPasswordForStoringInConfigFile(parTxt, "SHA1")
      Case Else
        parTxt = FormsAuthentication.HashPasswordForStoringInConfigFile(parTxt, "md5")
    End Select
    Return parTxt
  End Function

  ''' <summary>
  ''' Nothing is decoded here: the plain text is hashed with the same algorithm choice as EncodeMD5
  ''' and compared to the stored text with case-sensitive Equals, so the stored hash must use the
  ''' same letter case; a Nothing stored value throws.
  ''' </summary>
  Public Shared Function DecodeMD5(ByVal parEncrptyTxt As String, ByVal parPlainTxt As String, Optional ByVal parEncrptyType As Integer = EncrptyType.MD5) As Boolean
    Select Case parEncrptyType
      Case EncrptyType.SHA1
        parPlainTxt = FormsAuthentication.HashPasswordForStoringInConfigFile(parPlainTxt, "SHA1")
      Case Else
        parPlainTxt = FormsAuthentication.HashPasswordForStoringInConfigFile(parPlainTxt, "md5")
    End Select
    If parEncrptyTxt.Equals(parPlainTxt) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Encodes s with the named charset (an unknown name throws ArgumentException), hashes it, and
  ''' writes the 16 digest bytes as 32 lowercase hex characters, hence the capacity of 32.
  ''' </summary>
  Public Function GetMD5(ByVal s As String, ByVal _input_charset As String) As String
    Dim md5Provider As MD5 = New MD5CryptoServiceProvider
    Dim t As Byte() = md5Provider.ComputeHash(Encoding.GetEncoding(_input_charset).GetBytes(s))
    Dim sb As New StringBuilder(32)
    For i As Integer = 0 To t.Length - 1
      ' ToString("x") gives one digit below 16, so PadLeft restores the zero: byte 10 becomes "a"
      ' and then "0a".
      sb.Append(t(i).ToString("x").PadLeft(2, "0"c))
    Next
    Return sb.ToString()
  End Function

  ''' <summary>
  ''' MD5建议方法1
  ''' </summary>
  ''' <param name="ConvertString"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetMd5Str(ByVal ConvertString As String) As String
    Dim md5Provider As New System.Security.Cryptography.MD5CryptoServiceProvider
    ' Only digest bytes 4 to 11 are formatted, as "AB-CD-..." in uppercase; removing the dashes
    ' leaves 16 hex characters. Encoding.Default follows the machine's code page, so non-ASCII
    ' input can hash differently on other machines.
    Dim t2 As String = BitConverter.ToString(md5Provider.ComputeHash(Encoding.Default.GetBytes(ConvertString)), 4, 8)
    t2 = t2.Replace("-", "")
    Return t2
  End Function

  ''' <summary>
  ''' Same digits as GetMD5 (32 lowercase hex), but the bytes come from Encoding.Default rather than
  ''' a named charset.
  ''' </summary>
  Private Function gartanixMD5(ByVal str As String) As String
    Dim bytes As Byte() = Encoding.Default.GetBytes(str)
    bytes = New MD5CryptoServiceProvider().ComputeHash(bytes)
    Dim returnStr As String = ""
    For i As Integer = 0 To bytes.Length - 1
      returnStr += bytes(i).ToString("x").PadLeft(2, "0"c)
    Next
    Return returnStr
  End Function

  ''' <summary>
  ''' Same result as GetMd5Str: the 16 uppercase hex characters of digest bytes 4 to 11.
  ''' </summary>
  Private Function Get_MD5_Method1(ByVal strSource As String) As String
    Dim strResult, t As String
    Dim md5Provider As MD5 = New MD5CryptoServiceProvider
    Dim dataHashed() As Byte = md5Provider.ComputeHash(Encoding.Default.GetBytes(strSource))
    t = BitConverter.ToString(dataHashed, 4, 8)
    strResult = t.Replace("-", "")
    Return strResult
  End Function

  ''' <summary>
  ''' "X2" pads each byte to two uppercase digits itself, so this yields 32 characters from the
  ''' UTF-8 bytes without PadLeft.
  ''' </summary>
  Private Function Get_MD5_Method2(ByVal strSource As String) As String
    Dim strResult As String = ""
    Dim md5Provider As MD5 = MD5.Create()
    Dim dataHashed() As Byte = md5Provider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strSource))
    For i As Integer = 0 To dataHashed.Length - 1
      strResult += dataHashed(i).ToString("X2")
    Next
    Return strResult
  End Function

  Private Function Get_MD5_Method3(ByVal strSource As String) As String
    ' Same call as EncodeMD5's MD5 branch.
    Return (System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(strSource, "MD5"))
  End Function
#End Region

#Region "Web Config File"
  ''' <summary>
  ''' Chooses which web.config section the two methods below open; the numbers matter only to Select
  ''' Case.
  ''' </summary>
  Public Enum ConfigSession
    AppSettings = 0
    ConnectionStrings = 1
  End Enum

  ''' <summary>
  ''' Opens the configuration at the given virtual path and encrypts the chosen section with the
  ''' DPAPI provider. An already protected section is left alone, so repeat calls do nothing; a
  ''' value outside the enum leaves configSection Nothing and throws at the IsProtected check.
  ''' </summary>
  Public Shared Sub EncryptWebConfig(ByVal parAppPath As String, Optional ByVal parSession As ConfigSession = ConfigSession.ConnectionStrings)
    Dim config As Configuration = WebConfigurationManager.OpenWebConfiguration(parAppPath)
    Dim configSection As ConfigurationSection = Nothing
    Select Case parSession
      Case ConfigSession.AppSettings
        configSection = config.AppSettings
      Case ConfigSession.ConnectionStrings
        configSection = config.ConnectionStrings
    End Select
    If Not (configSection.SectionInformation.IsProtected) Then
      configSection.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
      ' ForceSave makes Save write the section even though only its protection changed.
      configSection.SectionInformation.ForceSave = True
      config.Save(ConfigurationSaveMode.Modified)
    End If
  End Sub

  ''' <summary>
  ''' Mirror of EncryptWebConfig: unprotects only when the section is protected, then saves it as
  ''' plain text.
  ''' </summary>
  Public Shared Sub DecryptWebConfig(ByVal parAppPath As String, Optional ByVal parSession As ConfigSession = ConfigSession.ConnectionStrings)
    Dim config As Configuration = WebConfigurationManager.OpenWebConfiguration(parAppPath)
    Dim configSection As ConfigurationSection = Nothing

    Select Case parSession
      Case ConfigSession.AppSettings
        configSection = config.AppSettings
      Case ConfigSession.ConnectionStrings
        configSection = config.ConnectionStrings
    End Select

    If (configSection.SectionInformation.IsProtected) Then
      configSection.SectionInformation.UnprotectSection()
      configSection.SectionInformation.ForceSave = True
      config.Save(ConfigurationSaveMode.Modified)
    End If
  End Sub
#End Region

#Region "RC2 Method"
  ''' <summary>
  ''' One provider, a 16-byte key and an 8-byte IV (RC2's block size) are shared by every call; a
  ''' round trip works only while EncryptString and DecryptString see the same Key and IV.
  ''' </summary>
  Protected Shared rc2 As New RC2CryptoServiceProvider
  Protected Shared Key(15) As Byte
  Protected Shared IV(7) As Byte
  ''' <summary>
  ''' UTF-8 bytes pass through the RC2 encryptor into memory and come back as Base64. Padding fills
  ''' the last 8-byte block: 5 input bytes give 8 cipher bytes and 12 Base64 characters, and an
  ''' empty string still gives one full block.
  ''' </summary>
  Public Shared Function EncryptString(ByVal Input As String) As String
    Dim _Buffer As Byte() = Encoding.UTF8.GetBytes(Input)
    Dim _MemoryStream As New MemoryStream()
    Dim _ICryptoTransform As ICryptoTransform = rc2.CreateEncryptor(Key, IV)
    Dim _CryptoStream As New CryptoStream(_MemoryStream, _ICryptoTransform, CryptoStreamMode.Write)
    _CryptoStream.Write(_Buffer, 0, _Buffer.Length)
    _CryptoStream.FlushFinalBlock()
    _CryptoStream.Close()
    _CryptoStream.Dispose()
    _ICryptoTransform.Dispose()
    rc2.Clear()
    ' ToArray still returns the bytes after the CryptoStream has closed the MemoryStream.
    Dim _Output As Byte() = _MemoryStream.ToArray()
    _MemoryStream.Close()
    _MemoryStream.Dispose()
    Dim result As String = Convert.ToBase64String(_Output)
    Return result
  End Function
  ''' <summary>
  ''' Reverse of EncryptString: bad Base64 raises FormatException, and a wrong key or altered text
  ''' usually fails at FlushFinalBlock with CryptographicException.
  ''' </summary>
  Public Shared Function DecryptString(ByVal Input As String) As String
    Dim _Buffer As Byte() = Convert.FromBase64String(Input)
    Dim _MemoryStream As New MemoryStream()
    Dim _ICryptoTransform As ICryptoTransform = rc2.CreateDecryptor(Key, IV)
    Dim _CryptoStream As New CryptoStream(_MemoryStream, _ICryptoTransform, CryptoStreamMode.Write)
    _CryptoStream.Write(_Buffer, 0, _Buffer.Length)
    _CryptoStream.FlushFinalBlock()
    _CryptoStream.Close()
    _CryptoStream.Dispose()
    _ICryptoTransform.Dispose()
    rc2.Clear()
    Dim _Output As Byte() = _MemoryStream.ToArray()
    _MemoryStream.Close()
    _MemoryStream.Dispose()
    Dim result As String = Encoding.UTF8.GetString(_Output)
    Return result
  End Function
#End Region

  ''' <summary>
  ''' GetEncoding runs before the Try, so an unknown charset name still throws; only a failure in
  ''' ToBase64String returns the input unchanged. With "utf-8", "ab" gives bytes 0x61 0x62 and then
  ''' "YWI=".
  ''' </summary>
  Public Function EncodeBase64(ByVal code_type As String, ByVal code As String) As String
    Dim encode As String = ""
    Dim bytes As Byte() = Encoding.GetEncoding(code_type).GetBytes(code)
    Try
      encode = Convert.ToBase64String(bytes)
    Catch ex As Exception
      encode = code
    End Try
    Return encode
  End Function

  ''' <summary>
  ''' No fallback here: invalid Base64 raises FormatException. "YWI=" with "utf-8" gives back "ab".
  ''' </summary>
  Public Function DecodeBase64(ByVal code_type As String, ByVal code As String) As String
    Dim Decode As String = ""
    Dim bytes As Byte() = Convert.FromBase64String(code)
    Decode = Encoding.GetEncoding(code_type).GetString(bytes)
    Return Decode
  End Function

#Region "Aes Method"
  ''' <summary>
  ''' Key and IV come from PBKDF2 over a fixed password and salt, so every call derives the same
  ''' pair and equal plain text always gives equal cipher text; DecryptDataByAES must derive them
  ''' identically.
  ''' </summary>
  Public Function EncryptDataByAES(ByVal parStrTxt As String) As String
    Dim password As String = "p@ssw0rd"
    Dim data As Byte() = Encoding.UTF8.GetBytes(parStrTxt)
    Dim encryData As Byte()
    Dim saltValueBytes As Byte() = System.Text.Encoding.UTF8.GetBytes("salt string")
    Dim rijndael As New RijndaelManaged()

    Dim rfc As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(password, saltValueBytes)

    rijndael.KeySize = 128
    ' Each GetBytes call continues the same derived stream: the first 16 bytes become the key and
    ' the next 16 the IV. Swapping these steps or changing either size changes both values and
    ' breaks decryption of stored data.
    rijndael.Key = rfc.GetBytes(rijndael.KeySize \ 8)
    rijndael.BlockSize = 128
    rijndael.IV = rfc.GetBytes(rijndael.BlockSize \ 8)
    Dim encryptor As ICryptoTransform = rijndael.CreateEncryptor()
    Dim msEncrypt As New MemoryStream()

    ' Output is padded to 16-byte blocks: 20 input bytes give 32 cipher bytes and 44 Base64
    ' characters.
    Dim csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
    csEncrypt.Write(data, 0, data.Length)
    csEncrypt.FlushFinalBlock()
    csEncrypt.Close()
    encryData = msEncrypt.ToArray()
    Dim enStr As String = Convert.ToBase64String(encryData)

    Return enStr
  End Function

  Public Function DecryptDataByAES(ByVal parStrTxt As String) As String
    Dim decryptData As Byte()
    Dim decStr As String
    Dim rijndael As New System.Security.Cryptography.RijndaelManaged()

    Dim rfc As New Rfc2898DeriveBytes("p@ssw0rd", System.Text.Encoding.UTF8.GetBytes("salt string"))
    rijndael.KeySize = 128
    rijndael.Key = rfc.GetBytes(rijndael.KeySize \ 8)
    rijndael.BlockSize = 128
    rijndael.IV = rfc.GetBytes(rijndael.BlockSize \ 8)

    Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor()

    Dim decryBytes As Byte() = Convert.FromBase64String(parStrTxt)

    Dim msDecrypt As New System.IO.MemoryStream()

    Dim csDecrypt As New System.Security.Cryptography.CryptoStream(msDecrypt, decryptor, System.Security.Cryptography.CryptoStreamMode.Write)

    csDecrypt.Write(decryBytes, 0, decryBytes.Length)
    csDecrypt.Flush()
    ' Flush does not finish decryption; Close runs the final block, strips the padding, and throws
    ' CryptographicException if the padding is invalid.
    csDecrypt.Close()
    decryptData = msDecrypt.ToArray()
    decStr = System.Text.Encoding.UTF8.GetString(decryptData)

    Return decStr
  End Function

  ''' <summary>
  ''' Both hash methods take a plain Integer, so only 0 selects SHA1 and any other value selects
  ''' MD5.
  ''' </summary>
  Public Enum EncrptyType
    SHA1 = 0
    MD5 = 1
  End Enum

#End Region

End Class
End Namespace
