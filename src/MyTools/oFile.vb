Namespace MyTools
Public Class oFile
    '屬性
    Private m_FileName As String
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    Private m_Path As String
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property

    Private m_Exten As String
    Public Property Exten() As String
        Get
            Return m_Exten
        End Get
        Set(ByVal value As String)
            m_Exten = value
        End Set
    End Property

    Public ReadOnly Property FullFileName() As String
        Get
            ' Rebuilds the full name with a backslash before the file name and a dot before the
            ' extension.
            Return m_Path & "\" & m_FileName & "." & m_Exten
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The path is everything before the last backslash, and the extension is the part after the
    ''' last dot: C:\d\x.v2.txt gives C:\d, x.v2 and txt. A name with no dot throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal thisFullFileName As String)
        Dim pathParts = Split(thisFullFileName, "\")
        Dim fileNameAndExten = pathParts(pathParts.Length - 1)

        ' The reversed name is split once, at its first dot, which is the name's last dot.
        Dim reversedParts = Split(StrReverse(fileNameAndExten), ".", 2)
        m_Exten = StrReverse(reversedParts(0))
        m_FileName = StrReverse(reversedParts(1))
        m_Path = String.Join("\", pathParts, 0, pathParts.Length - 1)
    End Sub

End Class
End Namespace
