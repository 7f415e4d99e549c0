' Converts date and time strings between the Western calendar and a Chinese year count, where the
' Chinese year is the Western year minus 1911, and writes them with a chosen separator. The enums
' select the output style, and every method is Shared, so there is no state between calls. Any
' DefaultFormat value is first resolved through ChkDateFormatType or ChkTimeFormatType, which read
' numbers from the web config. The core converters are WDateToCDate, WDateTimeToCDateTime,
' CDateToWDate and CDateTimeToWDateTime; the month-boundary, system-time and SQL helpers build a
' Western string and pass it through one of them. Input that cannot be parsed gives an empty
' string rather than an exception, except where DaysInMonth rejects its arguments.
Imports ToolsFun

Namespace MyTools
Public Class DateTool
    ''' <summary>
    ''' DefaultFormat means "ask the config"; ChkDateFormatType turns it into 1 or 2 only when the
    ''' DateFormatType setting holds one of those numbers.
    ''' </summary>
    Public Enum DateFormatType As Integer
        DefaultFormat = 0
        ChineseFormat = 1
        WesternFormat = 2
    End Enum
    ''' <summary>
    ''' The non-default values equal the numbers ChkTimeFormatType expects in the TimeFormatType
    ''' setting, 24 or 12, so the setting can be cast straight across.
    ''' </summary>
    Public Enum TimeFormatType As Integer
        DefaultFormat = 0
        TwentyFour = 24
        Twelve = 12
    End Enum
    ''' <summary>
    ''' Only the five listed values produce output in the converters; any other integer cast to this
    ''' enum matches no Case and yields an empty date.
    ''' </summary>
    Public Enum DateSplitSymbol
        Slash = 0
        Dash = 1
        Dot = 2
        ChtChar = 3
        None = 4
    End Enum
    Public Enum TimeSplitSymbol
        Colon = 0
        Dash = 1
        Dot = 2
        ChtChar = 3
        None = 4
    End Enum

    ''' <summary>
    ''' The input must pass IsDate, so it is parsed with the current culture; a full date-time
    ''' string works and only its time part is kept.
    ''' </summary>
    Public Shared Function TimeFormat(
                                ByVal parDateTime As String,
                                Optional ByVal parSplitSymbol As TimeSplitSymbol = TimeSplitSymbol.Colon,
                                Optional ByVal parTimeFormatType As TimeFormatType = TimeFormatType.TwentyFour,
                                Optional ByVal parFoceUseMyDateFormateType As Boolean = False) As String

        ' Only DefaultFormat is ever changed by ChkTimeFormatType, so any explicit 12 or 24 passes
        ' through whatever the flag says.
        If Not parFoceUseMyDateFormateType OrElse parTimeFormatType = TimeFormatType.DefaultFormat Then
            parTimeFormatType = ChkTimeFormatType(parTimeFormatType)
        End If
        If (IsDate(parDateTime)) Then
            Dim s_time As String
            Select Case parTimeFormatType
                Case TimeFormatType.Twelve
                    s_time = Format(CDate(parDateTime), "hh:mm:ss")

                ' Both TwentyFour and an unresolved DefaultFormat land here, giving 24-hour
                ' output; the 12-hour branch above carries no AM/PM marker.
                Case Else
                    s_time = Format(CDate(parDateTime), "HH:mm:ss")

            End Select
            ' The colons give way to the chosen separator; ChtChar writes 時, 分 and 秒 after the parts.
            Select Case parSplitSymbol
                Case TimeSplitSymbol.Dash
                    Return s_time.Replace(":", "-")
                Case TimeSplitSymbol.Dot
                    Return s_time.Replace(":", ".")
                Case TimeSplitSymbol.ChtChar
                    ' The Count argument of 1 limits the first Replace to the first colon, so
                    ' "20:45:59" becomes "20時45:59", then "20時45分59" and finally "20時45分59秒".
                    Return Replace(Replace(s_time, ":", "時", 1, 1), ":", "分") & "秒"
                Case TimeSplitSymbol.None
                    Return s_time.Replace(":", "")
                Case Else
                    Return s_time
            End Select

        Else
            Return ""

        End If
    End Function

    ''' <summary>
    ''' WesternFormat routes to CDateToWDate, which accepts either year style; every other value,
    ''' including an unresolved DefaultFormat, routes to WDateToCDate, which needs an
    ''' IsDate-parseable input.
    ''' </summary>
    Public Shared Function DateFormat(
                                ByVal parDate As String,
                                Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash,
                                Optional ByVal parDateFormatType As DateFormatType = DateFormatType.ChineseFormat,
                                Optional ByVal parFoceUseMyDateFormateType As Boolean = False) As String
        If Not parFoceUseMyDateFormateType OrElse parDateFormatType = DateFormatType.DefaultFormat Then
            parDateFormatType = ChkDateFormatType(parDateFormatType)
        End If
        '檢核是民國法還是西元法
        Select Case parDateFormatType
            Case DateFormatType.WesternFormat
                Return CDateToWDate(parDate, parSplitSymbol)
            Case Else
                Return WDateToCDate(parDate, parSplitSymbol)
        End Select
    End Function

    ''' <summary>
    ''' The date is parsed with CDate, and its four-digit year minus 1911 is padded by "0##" to at
    ''' least three digits, so 2024-07-09 gives "113/07/09" and 2010-01-05 gives "099/01/05".
    ''' </summary>
    Public Shared Function WDateToCDate(
                                ByVal parDate As String,
                                Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash) As String
        Dim pre_value As String = ""
        If (IsDate(parDate)) Then
            Try
                Select Case parSplitSymbol
                    Case DateSplitSymbol.ChtChar
                        ' Format(..., "yyyy") returns a string, and subtracting 1911 from it
                        ' converts it to a number before it is formatted again.
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "年" & Format(CDate(parDate), "MM") & "月" & Format(CDate(parDate), "dd") & "日"
                    Case DateSplitSymbol.Dash
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "-" & Format(CDate(parDate), "MM") & "-" & Format(CDate(parDate), "dd")
                    Case DateSplitSymbol.Dot
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "." & Format(CDate(parDate), "MM") & "." & Format(CDate(parDate), "dd")
                    Case DateSplitSymbol.Slash
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "/" & Format(CDate(parDate), "MM") & "/" & Format(CDate(parDate), "dd")
                    ' With no separator the parts run together, so 2024-07-09 becomes "1130709".
                    Case DateSplitSymbol.None
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & Format(CDate(parDate), "MM") & Format(CDate(parDate), "dd")
                End Select

            Catch ex As Exception
                Return ""

            End Try

        Else
            pre_value = ""

        End If

        Return pre_value
    End Function
    ''' <summary>
    ''' The date part follows the same rules as WDateToCDate; the time part is appended after a
    ''' single space.
    ''' </summary>
    Public Shared Function WDateTimeToCDateTime(
                                ByVal parDate As String,
                                Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash,
                                Optional ByVal parTimeFormat As TimeFormatType = TimeFormatType.TwentyFour) As String

        Dim pre_value As String = ""
        If (IsDate(parDate)) Then
            Try
                Select Case parSplitSymbol
                    Case DateSplitSymbol.ChtChar
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "年" & Format(CDate(parDate), "MM") & "月" & Format(CDate(parDate), "dd") & "日"
                    Case DateSplitSymbol.Dash
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "-" & Format(CDate(parDate), "MM") & "-" & Format(CDate(parDate), "dd")
                    Case DateSplitSymbol.Dot
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "." & Format(CDate(parDate), "MM") & "." & Format(CDate(parDate), "dd")
                    Case DateSplitSymbol.Slash
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & "/" & Format(CDate(parDate), "MM") & "/" & Format(CDate(parDate), "dd")
                    Case DateSplitSymbol.None
                        pre_value = Format(Format(CDate(parDate), "yyyy") - 1911, "0##") & Format(CDate(parDate), "MM") & Format(CDate(parDate), "dd")
                End Select

                Dim pre_value2 As String = ""
                Select Case parTimeFormat
                    Case TimeFormatType.Twelve
                        pre_value2 = Format(CDate(parDate), "hh:mm:ss")

                    Case TimeFormatType.TwentyFour
                        pre_value2 = Format(CDate(parDate), "HH:mm:ss")

                    ' For DefaultFormat or any other value the time is empty, but the joining
                    ' space is still appended.
                    Case Else
                        pre_value2 = ""

                End Select

                pre_value = pre_value & " " & pre_value2
            Catch ex As Exception
                Return ""

            End Try

        Else
            pre_value = ""

        End If

        Return pre_value
    End Function
    ''' <summary>
    ''' Accepts Chinese or Western years, with ".", "-", "/" or the 年/月/日 characters as delimiters,
    ''' and always returns a Western year with the month and day padded to two digits.
    ''' </summary>
    Public Shared Function CDateToWDate(
                                ByVal parDate As String,
                                Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash) As String
        Dim pre_value As String = ""
        Dim date_value As String = ""
        Dim date_part() As String
        ' For a String, comparison with Nothing is also true for "", so an empty input takes the
        ' Else branch and returns "".
        If parDate <> Nothing Then
            ' Every accepted delimiter is turned into "/", so "113年7月9日" becomes "113/7/9/" and
            ' its split has an empty fourth part that is never read.
            pre_value = Replace(parDate, ChrW(&H2E), "/").Replace("-", "/").Replace("年", "/").Replace("月", "/").Replace("日", "/")
            If pre_value = "" Then
                Return ""
            End If
            Try
                ' A "/" must appear after the first character; an undelimited input such as
                ' "1130709" returns "" here.
                If pre_value.IndexOf("/") > 0 Then
                    date_part = pre_value.Split("/")
                    ' A year above 1000 is treated as Western and reduced to the Chinese count, so
                    ' that both styles share the +1911 step below, e.g. 2024 → 113 → 2024.
                    If Val(date_part(0) & "") > 1000 Then
                        date_part(0) = Val(date_part(0)) - 1911
                    End If
                    If IsNumeric(date_part(0)) Then
                        Select Case parSplitSymbol
                            Case DateSplitSymbol.ChtChar
                                ' Adding 1911 to the string part makes VB convert it to a number,
                                ' so "113" gives 2024; Right("0" & "7", 2) gives "07". An input
                                ' with fewer than three parts makes the index fail, and the Catch
                                ' returns "".
                                date_value = (date_part(0) + 1911) & "年" & Right("0" & date_part(1), 2) & "月" & Right("0" & date_part(2), 2) & "日"
                            Case DateSplitSymbol.Dash
                                date_value = (date_part(0) + 1911) & "-" & Right("0" & date_part(1), 2) & "-" & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.Dot
                                date_value = (date_part(0) + 1911) & "." & Right("0" & date_part(1), 2) & "." & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.Slash
                                date_value = (date_part(0) + 1911) & "/" & Right("0" & date_part(1), 2) & "/" & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.None
                                date_value = (date_part(0) + 1911) & Right("0" & date_part(1), 2) & Right("0" & date_part(2), 2)
                        End Select
                    Else
                        date_value = ""
                    End If
                Else
                    date_value = ""

                End If

            Catch ex As Exception
                Return ""

            End Try
        Else
            date_value = ""
        End If

        Return date_value
    End Function

    ''' <summary>
    ''' Same date rules as CDateToWDate, plus an optional time after the first space, e.g.
    ''' "112/07/09 20:45:59" gives "2023/07/09 20:45:59".
    ''' </summary>
    Public Shared Function CDateTimeToWDateTime(
                                ByVal parDate As String,
                                Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash,
                                Optional ByVal parTimeFormat As TimeFormatType = TimeFormatType.TwentyFour) As String
        Dim pre_value As String = ""
        Dim date_value As String = ""
        Dim time_value As String = ""
        Dim date_part() As Object
        If parDate <> Nothing Then
            ' The delimiter replacement runs before the time is split off, so a time that uses "."
            ' or "-" is turned into slashes and then fails CDate, which makes the Catch return "".
            pre_value = Replace(parDate, ChrW(&H2E), "/").Replace("-", "/").Replace("年", "/").Replace("月", "/").Replace("日", "/")
            If pre_value = "" Then
                Return ""
            End If
            Try
                ' A time after the date, as in "112/07/09 20:45:59", is formatted by parTimeFormat
                ' and written after the Western date.
                Dim trimmed As String = Trim(pre_value)
                ' InStr is 1-based, so Mid(trimmed, space_at + 1) takes everything after the space
                ' and Left(trimmed, space_at - 1) takes everything before it.
                Dim space_at As Integer = InStr(trimmed, " ")
                If space_at > 0 Then
                    time_value = " " & Format(CDate(Mid(trimmed, space_at + 1)), IIf(parTimeFormat = TimeFormatType.Twelve, "hh:mm:ss", "HH:mm:ss"))
                    pre_value = Left(trimmed, space_at - 1)
                End If
                If pre_value.IndexOf("/") > 0 Then
                    date_part = pre_value.Split("/")
                    If Val(date_part(0)) > 1000 Then
                        date_part(0) = CStr(Val(date_part(0)) - 1911)
                    End If
                    If IsNumeric(date_part(0)) Then
                        Select Case parSplitSymbol
                            Case DateSplitSymbol.ChtChar
                                date_value = date_part(0) + 1911 & "年" & Right("0" & date_part(1), 2) & "月" & Right("0" & date_part(2), 2) & "日"
                            Case DateSplitSymbol.Dash
                                date_value = date_part(0) + 1911 & "-" & Right("0" & date_part(1), 2) & "-" & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.Dot
                                date_value = date_part(0) + 1911 & "." & Right("0" & date_part(1), 2) & "." & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.Slash
                                date_value = date_part(0) + 1911 & "/" & Right("0" & date_part(1), 2) & "/" & Right("0" & date_part(2), 2)
                            Case DateSplitSymbol.None
                                date_value = date_part(0) + 1911 & Right("0" & date_part(1), 2) & Right("0" & date_part(2), 2)
                        End Select
                        ' The time is appended only on this numeric-year path; every other outcome
                        ' returns "" even when a time was parsed.
                        date_value = date_value & time_value
                    Else
                        date_value = ""

                    End If
                Else
                    date_value = ""

                End If

            Catch ex As Exception
                Return ""

            End Try

        Else
            date_value = ""

        End If

        Return date_value
    End Function

    ''' <summary>
    ''' Returns the Western slash date in single quotes for SQL text, e.g. "113/7/9" →
    ''' "'2024/07/09'", or the unquoted word Null when conversion gives "".
    ''' </summary>
    Public Shared Function GetSqlDateFormat(ByVal parDate As String) As String

        Dim s_ans As String = CDateToWDate(parDate)
        If s_ans = "" Then
            Return "Null"
        Else
            Return "'" & s_ans & "'"
        End If

    End Function

    ''' <summary>
    ''' A year of 0 means the current year, and a year shorter than four digits is read as a Chinese
    ''' year and has 1911 added; e.g. (113, 3) builds "2024/03/01".
    ''' </summary>
    Public Shared Function GetMonthStarDate(ByVal parYear As Integer, ByVal parMonth As Integer,
                                            Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash,
                                            Optional ByVal parDateFormatType As DateFormatType = DateFormatType.ChineseFormat,
                                            Optional ByVal parFoceUseMyDateFormateType As Boolean = False) As String

        If Not parFoceUseMyDateFormateType OrElse parDateFormatType = DateFormatType.DefaultFormat Then
            parDateFormatType = ChkDateFormatType(parDateFormatType)
        End If
        If Val(parYear & "") = 0 Then
            parYear = Now.Year
        End If
        If parYear.ToString.Length < 4 Then
            parYear = parYear + 1911
        End If

        Dim s_date As String

        ' The month is not checked here; a month such as 13 yields a string that WDateToCDate
        ' rejects with "".
        s_date = parYear & "/" & Right("0" & parMonth, 2) & "/" & "01"

        ' An unresolved DefaultFormat matches neither Case, so the built "yyyy/MM/01" string is
        ' returned as is and the separator argument is ignored.
        Select Case parDateFormatType
            Case DateFormatType.ChineseFormat
                ' Chinese output converts the built date to "113/03/01", Western output keeps the
                ' Western year; both take the chosen separator.
                s_date = WDateToCDate(s_date, parSplitSymbol)
            Case DateFormatType.WesternFormat
                s_date = CDateToWDate(s_date, parSplitSymbol)

        End Select

        Return s_date

    End Function
    ''' <summary>
    ''' Year handling matches GetMonthStarDate; the last day comes from DaysInMonth, so (113, 2)
    ''' builds "2024/02/29" and Chinese output gives "113/02/29".
    ''' </summary>
    Public Shared Function GetMonthFinishDate(ByVal parYear As Integer, ByVal parMonth As Integer,
                                          Optional ByVal parSplitSymbol As DateSplitSymbol = DateSplitSymbol.Slash,
                                          Optional ByVal parDateFormatType As DateFormatType = DateFormatType.ChineseFormat,
                                          Optional ByVal parFoceUseMyDateFormateType As Boolean = False) As String

        If Not parFoceUseMyDateFormateType OrElse parDateFormatType = DateFormatType.DefaultFormat Then
            parDateFormatType = ChkDateFormatType(parDateFormatType)
        End If

        If Val(parYear & "") = 0 Then
            parYear = Now.Year
        End If

        If parYear.ToString.Length < 4 OrElse Val(parYear & "") < 1000 Then
            parYear = parYear + 1911
        End If

        ' DaysInMonth throws ArgumentOutOfRangeException for a month outside 1–12 or a year
        ' outside 1–9999, and nothing here catches it.
        Dim s_date As String = parYear & "/" &
                                Right("0" & parMonth, 2) & "/" &
                                DateTime.DaysInMonth(parYear, parMonth)

        Select Case parDateFormatType
            Case DateFormatType.ChineseFormat
                s_date = WDateToCDate(s_date, parSplitSymbol)
            Case DateFormatType.WesternFormat
                s_date = CDateToWDate(s_date, parSplitSymbol)

        End Select

        Return s_date

    End Function

    Public Shared Function GetWestSysDateTime(Optional ByVal parTimeFormat As TimeFormatType = TimeFormatType.TwentyFour) As String
        ' In a .NET custom date format "/" stands for the current culture's date separator, so the
        ' slashes reflect the culture; the 12-hour pattern has no AM/PM marker.
        Dim s_dateTime As String = Format(System.DateTime.Now, IIf(parTimeFormat = TimeFormatType.Twelve, "yyyy/MM/dd hh:mm:ss", "yyyy/MM/dd HH:mm:ss"))
        Return s_dateTime
    End Function

    ''' <summary>
    ''' The Western string is parsed again by CDate inside WDateTimeToCDateTime and written with the
    ''' default Slash separator, e.g. 2024/07/09 20:45:59 → "113/07/09 20:45:59".
    ''' </summary>
    Public Shared Function GetChtSysDateTime(Optional ByVal parTimeFormat As TimeFormatType = TimeFormatType.TwentyFour) As String
        Dim s_dateTime As String = GetWestSysDateTime(parTimeFormat)

        s_dateTime = WDateTimeToCDateTime(s_dateTime, , parTimeFormat)

        Return s_dateTime
    End Function

    Public Shared Function GetSysDateTime(Optional ByVal parTimeFormat As TimeFormatType = TimeFormatType.TwentyFour,
                                    Optional ByVal parDateFormatType As DateFormatType = DateFormatType.ChineseFormat,
                                    Optional ByVal parFoceUseMyDateFormateType As Boolean = False) As String
        ' If the config leaves DefaultFormat unresolved, the Case Else below gives the Chinese
        ' form.
        If Not parFoceUseMyDateFormateType OrElse parDateFormatType = DateFormatType.DefaultFormat Then
            parDateFormatType = ChkDateFormatType(parDateFormatType)
        End If
        Select Case parDateFormatType
            Case DateFormatType.WesternFormat
                Return GetWestSysDateTime(parTimeFormat)
            Case Else
                Return GetChtSysDateTime(parTimeFormat)
        End Select
    End Function
    ''' <summary>
    ''' Reads the DateFormatType setting only for DefaultFormat; Val turns a missing or non-numeric
    ''' setting into 0, which matches no Case, so DefaultFormat comes back unchanged for the
    ''' caller's own Select to handle.
    ''' </summary>
    Private Shared Function ChkDateFormatType(ByVal parDateFormatType As DateFormatType) As DateFormatType
        Dim a_TmpVal As Integer
        If parDateFormatType = DateFormatType.DefaultFormat Then
            a_TmpVal = Val(ConfigTool.GetAppSettingVal("DateFormatType", ConfigTool.ConfigType.WebConfig) & "")
            Select Case a_TmpVal
                Case DateFormatType.ChineseFormat
                    Return DateFormatType.ChineseFormat
                Case DateFormatType.WesternFormat
                    Return DateFormatType.WesternFormat
                Case Else
                    Return parDateFormatType
            End Select
        Else
            Return parDateFormatType
        End If
    End Function

    ''' <summary>
    ''' Works like ChkDateFormatType with the TimeFormatType setting; only 12 or 24 are taken from
    ''' the config, and any other setting returns DefaultFormat, which callers treat as 24-hour.
    ''' </summary>
    Private Shared Function ChkTimeFormatType(ByVal parTimeFormatType As TimeFormatType) As TimeFormatType
        Dim a_TmpVal As Integer
        If parTimeFormatType = TimeFormatType.DefaultFormat Then
            a_TmpVal = Val(ConfigTool.GetAppSettingVal("TimeFormatType", ConfigTool.ConfigType.WebConfig) & "")
            Select Case a_TmpVal
                Case TimeFormatType.Twelve
                    Return TimeFormatType.Twelve
                Case TimeFormatType.TwentyFour
                    Return TimeFormatType.TwentyFour
                Case Else
                    Return parTimeFormatType
            End Select
        Else
            Return parTimeFormatType
        End If
    End Function

End Class
End Namespace
