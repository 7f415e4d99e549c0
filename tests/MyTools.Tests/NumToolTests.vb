''' <summary>
''' Pins down NumTool's number formatting, its conversions to Chinese numerals and amounts, digit
''' extraction and integer arithmetic, plus OddEven's parity checks. Each case pairs one input with
''' the exact text or value expected, so any change in rounding, grouping, zero handling or wording
''' fails here.
''' </summary>
Public Class NumToolTests

    <Fact>
    Public Sub FormatNumberVal_FormatsByTheOptions()
        Assert.Equal("1,234,567.89", NumTool.FormatNumberVal("1,234,567.891", 2))
        ' The fourth argument divides the value, so 1,500 divided by 1000 gives 1.5.
        Assert.Equal("1.5", NumTool.FormatNumberVal("1,500", , , 1000))
        Assert.Equal("(1,234)", NumTool.FormatNumberVal("-1234", , , , NumTool.NegativeShowType.Bracket))
        Assert.Equal("-1234", NumTool.FormatNumberVal("-1234", , False))
        ' Blank, Nothing and zero all take the zero branch: Dash gives "-", Empty gives "" and the
        ' default gives "0".
        Assert.Equal("-", NumTool.FormatNumberVal(" ", , , , , NumTool.ZeroShowType.Dash))
        Assert.Equal("0", NumTool.FormatNumberVal(Nothing))
        Assert.Equal("-", NumTool.FormatNumberVal("0", , , , , NumTool.ZeroShowType.Dash))
        Assert.Equal("", NumTool.FormatNumberVal("0.00", , , , , NumTool.ZeroShowType.Empty))
    End Sub

    <Fact>
    Public Sub ChineseNumeralsAndYear()
        Assert.Equal("一百○五", NumTool.WNumToCNum(105))
        Assert.Equal("二十", NumTool.WNumToCNum(20))
        Assert.Equal("九百九十九", NumTool.WNumToCNum(999))
        Assert.Equal("", NumTool.WNumToCNum(0))
        ' Unlike WNumToCNum, the year form writes three-digit values partly digit by digit, as 113
        ' and 100 show, while 88 reads as an ordinary number.
        Assert.Equal("一一十三", NumTool.WNumToChineseYear(113))
        Assert.Equal("八十八", NumTool.WNumToChineseYear(88))
        Assert.Equal("一○○", NumTool.WNumToChineseYear(100))
    End Sub

    <Fact>
    Public Sub FinancialAmountInWords()
        ' A run of zeros inside an amount becomes a single 零, and an all-zero 萬 group is left out
        ' entirely, as 100001234 shows.
        Assert.Equal("壹萬零伍拾元", NumTool.WNumToChtNum(10050))
        Assert.Equal("壹佰貳拾參元", NumTool.WNumToChtNum(123))
        Assert.Equal("壹拾萬元", NumTool.WNumToChtNum(100000))
        Assert.Equal("玖億捌仟柒佰陸拾伍萬肆仟參佰貳拾壹元", NumTool.WNumToChtNum(987654321))
        Assert.Equal("壹億元", NumTool.WNumToChtNum(100000000))
        Assert.Equal("壹億零壹仟貳佰參拾肆元", NumTool.WNumToChtNum(100001234))
        Assert.Equal("壹億零伍萬元", NumTool.WNumToChtNum(100050000))
    End Sub

    <Fact>
    Public Sub DigitsOutOfText()
        Assert.Equal(12, NumTool.GetAllNumFrmString("a1b2"))
        Assert.Throws(Of InvalidCastException)(Function() NumTool.GetAllNumFrmString("none"))
    End Sub

    <Fact>
    Public Sub DivisionRoundedUp_GcdAndLcm()
        ' GetIntVal is division rounded up: 7/2 = 3.5 gives 4, 6/2 stays 3, and 7/2.5 = 2.8 gives
        ' 3.
        Assert.Equal(4, NumTool.GetIntVal(7, 2))
        Assert.Equal(3, NumTool.GetIntVal(6, 2))
        Assert.Equal(3, NumTool.GetIntVal(7, 2.5))
        Assert.Equal(6, NumTool.GreatestCommonDivisor(12, 18))
        Assert.Equal(1, NumTool.GreatestCommonDivisor(7, 5))
        ' A zero divisor raises DivideByZeroException rather than returning the other number.
        Assert.Throws(Of DivideByZeroException)(Function() NumTool.GreatestCommonDivisor(3, 0))
        Assert.Equal(12, NumTool.LeastCommonMultiple(4, 6))
        Assert.Equal(35, NumTool.LeastCommonMultiple(5, 7))
        ' The product 5,000,000,000 exceeds Int32, so plain a*b/gcd in Integer arithmetic would
        ' not reach 100000.
        Assert.Equal(100000, NumTool.LeastCommonMultiple(100000, 50000))
    End Sub

    <Fact>
    Public Sub OddOrEven()
        Assert.True(OddEven.IsEven(4))
        Assert.True(OddEven.IsOdd(-3))
        Assert.False(OddEven.IsOdd(0))
    End Sub

End Class
