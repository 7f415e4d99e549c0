Public Class DateToolTests

    <Fact>
    Public Sub SetAccountDate_HoldsTheDateInsideTheYear()
        Assert.Equal("113/05/06", BaseTool.SetAccountDate(113, "113-05-06"))
        Assert.Equal("113/12/31", BaseTool.SetAccountDate(113, "2025/01/02"))
        Assert.Equal("113/05/06", BaseTool.SetAccountDate(113, "2024/05/06"))
        Assert.Equal("113/01/01", BaseTool.SetAccountDate(113, "112.07.08"))
        Assert.Equal("2024/12/31", BaseTool.SetAccountDate(113, "114/01/02", False))
        Assert.Equal("", BaseTool.SetAccountDate(113, "1130506"))
    End Sub

    <Fact>
    Public Sub WesternToMinguo_DateAndDateTime()
        Assert.Equal("113/03/05", DateTool.WDateToCDate("2024/03/05"))
        Assert.Equal("088年12月31日", DateTool.WDateToCDate("1999/12/31", DateTool.DateSplitSymbol.ChtChar))
        Assert.Equal("1130305", DateTool.WDateToCDate("2024/03/05", DateTool.DateSplitSymbol.None))
        Assert.Equal("", DateTool.WDateToCDate("not a date"))
        Assert.Equal("113-03-05 14:30:00", DateTool.WDateTimeToCDateTime("2024/03/05 14:30:00", DateTool.DateSplitSymbol.Dash))
        Assert.Equal("113.03.05 02:30:00", DateTool.WDateTimeToCDateTime("2024/03/05 14:30:00", DateTool.DateSplitSymbol.Dot, DateTool.TimeFormatType.Twelve))
    End Sub

    <Fact>
    Public Sub MinguoOrWesternToWestern_DateAndDateTime()
        Assert.Equal("2024/03/05", DateTool.CDateToWDate("113/3/5"))
        Assert.Equal("2024/03/05", DateTool.CDateToWDate("2024-3-5"))
        Assert.Equal("2024年03月05日", DateTool.CDateToWDate("113年3月5日", DateTool.DateSplitSymbol.ChtChar))
        Assert.Equal("", DateTool.CDateToWDate("1130305"))
        Assert.Equal("", DateTool.CDateToWDate("113/3"))
        Assert.Equal("20240305", DateTool.CDateTimeToWDateTime("113.3.5", DateTool.DateSplitSymbol.None))
        Assert.Equal("", DateTool.CDateTimeToWDateTime("abc/3/5"))
        Assert.Equal("2023/07/09 20:45:59", DateTool.CDateTimeToWDateTime("112/07/09 20:45:59"))
        Assert.Equal("2023/07/09 08:05:03", DateTool.CDateTimeToWDateTime("112-7-9 20:05:03", , DateTool.TimeFormatType.Twelve))
    End Sub

    <Fact>
    Public Sub DateAndTimeFormat_FollowTheConfiguredTypes()
        ' The test configuration sets DateFormatType 2 (Western) and TimeFormatType 12.
        Assert.Equal("2024/03/05", DateTool.DateFormat("113/03/05", , DateTool.DateFormatType.DefaultFormat))
        Assert.Equal("113/03/05", DateTool.DateFormat("2024/03/05"))
        Assert.Equal("02:30:00", DateTool.TimeFormat("2024/03/05 14:30:00", , DateTool.TimeFormatType.DefaultFormat))
        Assert.Equal("14:30:00", DateTool.TimeFormat("2024/03/05 14:30:00"))
        Assert.Equal("", DateTool.TimeFormat("later"))
        Assert.Equal("14.30.09", DateTool.TimeFormat("2024/03/05 14:30:09", DateTool.TimeSplitSymbol.Dot))
        Assert.Equal("14時30分09秒", DateTool.TimeFormat("2024/03/05 14:30:09", DateTool.TimeSplitSymbol.ChtChar))
    End Sub

    <Fact>
    Public Sub GetSqlDateFormat_QuotesTheDateOrGivesNull()
        Assert.Equal("'2024/03/05'", DateTool.GetSqlDateFormat("113/03/05"))
        Assert.Equal("Null", DateTool.GetSqlDateFormat(""))
    End Sub

    <Fact>
    Public Sub MonthStartAndFinish()
        Assert.Equal("113/02/01", DateTool.GetMonthStarDate(113, 2))
        Assert.Equal("2024/02/01", DateTool.GetMonthStarDate(2024, 2, , DateTool.DateFormatType.WesternFormat))
        Assert.Equal("113-02-01", DateTool.GetMonthStarDate(113, 2, DateTool.DateSplitSymbol.Dash))
        Assert.Equal("2024.02.29", DateTool.GetMonthFinishDate(2024, 2, DateTool.DateSplitSymbol.Dot, DateTool.DateFormatType.WesternFormat))
        Assert.Equal("113/02/29", DateTool.GetMonthFinishDate(2024, 2))
        Assert.Equal("2023/02/28", DateTool.GetMonthFinishDate(112, 2, , DateTool.DateFormatType.WesternFormat))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() DateTool.GetMonthFinishDate(2024, 13))
    End Sub

    <Fact>
    Public Sub SystemDateTime_AsText()
        Dim west As String = DateTool.GetWestSysDateTime()
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d$", west)
        Assert.Equal(Now.Year, CInt(west.Substring(0, 4)))
        Assert.Matches("^\d{3}/\d\d/\d\d \d\d:\d\d:\d\d$", DateTool.GetChtSysDateTime())
        Assert.Matches("^\d{3}/\d\d/\d\d ", DateTool.GetSysDateTime())
        Assert.Matches("^\d{4}/\d\d/\d\d ", DateTool.GetSysDateTime(, DateTool.DateFormatType.WesternFormat))
        Dim hourBefore As String = Format(Now, "hh")
        Dim twelve As String = DateTool.GetWestSysDateTime(DateTool.TimeFormatType.Twelve)
        Assert.Contains(twelve.Substring(11, 2), {hourBefore, Format(Now, "hh")})
    End Sub

End Class
