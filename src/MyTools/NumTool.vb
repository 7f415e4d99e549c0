' Shared helpers that turn numbers into display text and do small integer arithmetic, keeping no
' state between calls. FormatNumberVal reads a string with Val, divides it by a divisor and builds
' its output with FormatNumber; the two nested enums choose how negatives and zeros appear. Three
' converters spell whole numbers in Chinese characters: digits with 百 and 十, plain year-style
' digits, and formal financial numerals ending in 元. The rest pull digits out of text, divide with
' optional rounding up, and find a greatest common divisor and least common multiple.
Imports System.Math

Namespace MyTools
Public Class NumTool
    ''' <summary>
    ''' 格式化數字
    ''' </summary>
    ''' <param name="parValue">待格式的數字</param>
    ''' <param name="parDecimal">小數的位數（-1代表原有位數）</param>
    ''' <param name="parGroupFlag">是否啟用千分位</param>
    ''' <param name="parDenominator">除數（默認為1，若需將結果縮小指定倍數時填指定倍數）</param>
    ''' <param name="parNegativeShowType">負數的顯示方式（1、帶負號 2、帶括號）</param>
    ''' <param name="parZeroShowType">零的顯示方式（0、顯示0 1、顯示- 2、顯示空值）</param>
    ''' <returns>格式化後的數字</returns>
    Public Shared Function FormatNumberVal(ByVal parValue As String, Optional ByVal parDecimal As Integer = -1, Optional ByVal parGroupFlag As Boolean = True, Optional ByVal parDenominator As Double = 1, Optional ByVal parNegativeShowType As NegativeShowType = NegativeShowType.Dash, Optional ByVal parZeroShowType As ZeroShowType = ZeroShowType.Zero) As String
        Dim nIsMinus As Boolean = False
        Dim nLeft = ""
        Dim nDecimal = ""
        ' Blank or Nothing input skips parsing and goes straight to the zero handling at the end,
        ' so with the default ZeroShowType.Zero it returns "0".
        If Trim(parValue & "") = "" Then
            FormatNumberVal = ""
        Else
            ' Val stops at the first character it cannot read, so separators are removed first;
            ' the quotient is stored back into the string parameter, so later steps work on its
            ' text: "1,234.5" with divisor 10 becomes "123.45".
            parValue = Val(parValue.Replace(",", "")) / parDenominator

            ' The split only counts the decimals the scaled value has: "123.45" gives nLeft "123"
            ' and nDecimal "45".
            If parValue.IndexOf(".") > 0 Then
                nLeft = parValue.Split(".")(0)
                nDecimal = parValue.Split(".")(1)
            Else
                nLeft = parValue
            End If
            If Val(nDecimal & "") = 0 Then '小數若為0，可強制不顯示小數
                nDecimal = ""
            End If
            ' With the default -1 the output keeps the value's own decimals: "123.45" keeps 2, and
            ' "1500" keeps 0.
            If parDecimal = -1 Then parDecimal = Len(nDecimal)
            ' If the part before the dot is not numeric the result stays empty, and the zero
            ' handling below decides the output.
            If IsNumeric(Replace(nLeft, ",", "")) Then
                If Val(Replace(nLeft, ",", "")) < 0 Then '正負類型決定
                    nIsMinus = True
                End If
                Select Case parNegativeShowType
                    Case NegativeShowType.Bracket '帶括號
                        ' parGroupFlag converts to TriState, True to TriState.True and False to
                        ' TriState.False; with parentheses, -1500 and 0 decimals gives (1,500).
                        FormatNumberVal = FormatNumber(parValue, parDecimal, , TriState.True, parGroupFlag) '帶括號(123,456)
                    Case Else
                        ' Any other value, including Dash, gives a leading minus: -1,500.
                        FormatNumberVal = FormatNumber(parValue, parDecimal, , TriState.False, parGroupFlag) '負號-123,456
                End Select

            Else
                FormatNumberVal = ""
            End If
        End If

        ' Reached when the result is empty (blank or non-numeric input), or when the value is zero
        ' and zero is to show as a dash or as nothing.
        If FormatNumberVal = "" OrElse (parZeroShowType <> ZeroShowType.Zero AndAlso Val(parValue & "") = 0) Then '空值處理
            ' Zero is judged on the scaled value, not on the rounded text: "0.004" with 2 decimals
            ' stays 0.00 rather than becoming a dash.
            Select Case parZeroShowType
                Case ZeroShowType.Dash
                    FormatNumberVal = "-"
                Case ZeroShowType.Empty
                    FormatNumberVal = ""
                Case Else
                    ' With ZeroShowType.Zero this branch is entered only for an empty result.
                    FormatNumberVal = "0"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Spells 0 to 999 with one character per digit plus 百 and 十: 105 gives 一百○五, 25 gives 二十五, 10
    ''' gives 一十, 100 gives 一百 and 0 an empty string; from 1000 the hundreds digit passes 9 and
    ''' indexing ChineseNumberA throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function WNumToCNum(ByVal parNum As Integer) As String
        Dim A, B, C, D As Integer
        Dim ChineseNumberA() As String = New String() {"○", "一", "二", "三", "四", "五", "六", "七", "八", "九"}

        Dim number As Integer, C_number As String
        number = parNum
        C_number = ""
        ' A, B and C are the hundreds, tens and units digits and D the remainder below 100: 347
        ' gives A 3, D 47, B 4 and C 7.
        A = number \ 100
        D = number - 100 * A
        B = D \ 10
        C = D - 10 * B

        If A > 0 Then
            C_number = ChineseNumberA(A) & "百"
        End If

        If B = 0 Then
            If C <> 0 Then
                If A > 0 Then
                    C_number = C_number & ChineseNumberA(B) & ChineseNumberA(C)
                Else
                    C_number = C_number & ChineseNumberA(C)
                End If

            End If
        Else
            If C <> 0 Then
                C_number = C_number & ChineseNumberA(B) & "十" & ChineseNumberA(C)
            Else
                C_number = C_number & ChineseNumberA(B) & "十"
            End If

        End If

        WNumToCNum = C_number
    End Function

    ''' <summary>
    ''' Works like WNumToCNum but writes the hundreds digit without 百, so 105 gives 一○五 and 98 gives
    ''' 九十八; the same 0 to 999 range applies.
    ''' </summary>
    Public Shared Function WNumToChineseYear(ByVal parNum As Integer) As String
        Dim A, B, C, D As Integer
        Dim ChineseNumberA() As String = New String() {"○", "一", "二", "三", "四", "五", "六", "七", "八", "九"}

        Dim number As Integer, C_number As String
        number = parNum
        C_number = ""
        A = number \ 100
        D = number - 100 * A
        B = D \ 10
        C = D - 10 * B

        If A > 0 Then
            C_number = ChineseNumberA(A)
        End If

        If B = 0 Then
            If C <> 0 Then
                If A > 0 Then
                    C_number = C_number & ChineseNumberA(B) & ChineseNumberA(C)
                Else
                    C_number = C_number & ChineseNumberA(C)
                End If
            ElseIf A > 0 Then
                ' A whole hundred writes both zeros: 100 gives 一○○.
                C_number = C_number & ChineseNumberA(B) & ChineseNumberA(C)
            End If
        Else
            If C <> 0 Then
                C_number = C_number & ChineseNumberA(B) & "十" & ChineseNumberA(C)
            Else
                C_number = C_number & ChineseNumberA(B) & "十"
            End If

        End If

        WNumToChineseYear = C_number
    End Function

    ''' <summary>
    ''' Spells a whole number in formal financial numerals ending in 元, one character of the
    ''' Double's text at a time: each digit indexes chtNum, and its position from the right picks
    ''' the unit.
    ''' </summary>
    Public Shared Function WNumToChtNum(ByVal thisNum As Double) As String
        Dim longNum, tempNum As String
        Dim i, tempIndex As Integer
        Dim chtNum(), chtUnit(), chtUnitOther() As String
        Dim zeroFl As Boolean
        ' Each character is compared with 0 and used as an index into chtNum, so the text is
        ' expected to hold digits only.
        longNum = thisNum
        tempIndex = Len(longNum)
        tempNum = ""
        chtNum = New String() {"零", "壹", "貳", "參", "肆", "伍", "陸", "柒", "捌", "玖"}
        chtUnit = New String() {"元", "拾", "佰", "仟", "萬", "拾", "佰", "仟", "億"}
        chtUnitOther = New String() {"萬", "拾", "佰", "仟", "億"}
        ' Past four digits the leading digits take units from chtUnitOther, counted from 萬, and
        ' the last four from chtUnit; chtUnitOther's five entries allow nine digits in all.
        If tempIndex > 4 Then
            For i = 1 To tempIndex - 4
                If Mid(longNum, i, 1) = 0 Then
                    ' zeroFl folds a run of zeros into one 零 and is cleared by the next nonzero
                    ' digit: 1005 gives 壹仟零伍元.
                    If zeroFl Then
                    Else
                        zeroFl = True
                        tempNum = tempNum & chtNum(Mid(longNum, i, 1))
                    End If
                Else
                    zeroFl = False
                    ' For 123456, tempIndex is 6, so digit 1 at i 1 takes chtUnitOther(1), 拾, and
                    ' digit 2 takes 萬, giving 壹拾貳萬 before the last four digits add 參仟肆佰伍拾陸元.
                    tempNum = tempNum & chtNum(Mid(longNum, i, 1)) & chtUnitOther(tempIndex - 4 - i)
                End If
            Next i
            ' An upper part that ends in zero has its 零 replaced by 萬: 100000 gives 壹拾零, then 壹拾萬.
            ' Where the whole 萬 group is zero, as in 100001234, no 萬 is written and that 零 leads
            ' into the last four digits: 壹億零壹仟貳佰參拾肆元.
            If Val(Right(Left(longNum, tempIndex - 4), 4)) > 0 Then
                If Right(tempNum, 1) = "零" Then tempNum = Left(tempNum, Len(tempNum) - 1) & "萬"
                ' Clearing zeroFl lets a zero that opens the last four digits write its own 零:
                ' 100034 gives 壹拾萬零參拾肆元.
                zeroFl = False
            End If
            For i = tempIndex - 4 + 1 To tempIndex
                If Mid(longNum, i, 1) = 0 Then
                    If zeroFl Then
                    Else
                        zeroFl = True
                        tempNum = tempNum & chtNum(Mid(longNum, i, 1))
                    End If
                Else
                    zeroFl = False
                    tempNum = tempNum & chtNum(Mid(longNum, i, 1)) & chtUnit(tempIndex - i)
                End If
            Next i

        Else
            For i = 1 To tempIndex
                If Mid(longNum, i, 1) = 0 Then
                    If zeroFl Then
                    Else
                        zeroFl = True
                        tempNum = tempNum & chtNum(Mid(longNum, i, 1))
                    End If
                Else
                    zeroFl = False
                    tempNum = tempNum & chtNum(Mid(longNum, i, 1)) & chtUnit(tempIndex - i)
                End If
            Next i
        End If

        ' A number ending in zero leaves a trailing 零, which becomes 元: 1200 gives 壹仟貳佰元 and 0
        ' gives 元.
        If Right(tempNum, 1) = "零" Then tempNum = Left(tempNum, Len(tempNum) - 1) & "元"
        Return tempNum

    End Function

    ''' <summary>
    ''' Keeps each character IsNumeric accepts and returns them joined as an Integer: "AB12C3" gives
    ''' 123, and "a07" gives 7 since the leading zero is lost.
    ''' </summary>
    Public Shared Function GetAllNumFrmString(ByVal parVal As String) As Integer
        Dim nRet As String = ""

        For i = 1 To parVal.Length
            If IsNumeric(Mid(parVal, i, 1)) Then
                nRet = nRet & Mid(parVal, i, 1)
            End If
        Next
        ' The string converts to Integer on return, so text with no digits leaves an empty string,
        ' which throws InvalidCastException.
        Return nRet
    End Function

    ''' <summary>
    ''' 取得整數值(不含四捨五入)
    ''' </summary>
    ''' <param name="parNumerator">分子</param>
    ''' <param name="parDenominator">分母</param>
    Public Shared Function GetIntVal(ByVal parNumerator As Integer, ByVal parDenominator As Double, Optional ByVal parRound As Boolean = True) As Integer
        Dim nRet As Integer
        ' With parRound, rounds up when the division leaves a positive remainder: 7 and 2 give 3,
        ' then 4, and 7 and 2.5 give 2, then 3. A zero denominator throws OverflowException.
        nRet = Fix(parNumerator / parDenominator)

        ' Mod keeps the numerator's sign, so negatives never round up: -7 and 2 give Fix(-3.5),
        ' which is -3, with remainder -1.
        If parRound AndAlso parNumerator Mod parDenominator > 0 Then
            nRet = nRet + 1
        End If
        Return nRet
    End Function

    ''' <summary>
    ''' 輾轉相除法求最大公因數 GreatestCommonDivisor
    ''' </summary>
    Public Shared Function GreatestCommonDivisor(ByVal parA As Integer, ByVal parB As Integer) As Integer
        ' Euclid's algorithm: 12 and 18 give remainders 12, 6, then 0, returning 6; a zero second
        ' argument throws DivideByZeroException on the first Mod.
        Dim r As Integer = parA Mod parB
        While (r <> 0)
            parA = parB
            parB = r
            r = parA Mod parB
        End While
        Return parB
    End Function

    ''' <summary>
    ''' 欲求a,b的最小公倍數
    ''' </summary>
    Public Shared Function LeastCommonMultiple(ByVal parA As Integer, ByVal parB As Integer) As Integer
        ' Walks multiples of the larger number until the smaller divides one: 4 and 6 try 6, then
        ' 12, which 4 divides, so 12.
        Dim C As Integer = 0
        Dim SmallNumber As Integer = Min(parA, parB)
        Dim BigNumber As Integer = Max(parA, parB)

        C = BigNumber
        ' The product bounds the walk and is taken as Long so it stays in range; coprime inputs
        ' such as 4 and 9 end at 36.
        While C < CLng(parA) * parB
            If C Mod SmallNumber = 0 Then
                Exit While
            End If
            C = C + BigNumber
        End While
        Return C
    End Function

    ''' <summary>
    ''' Used by FormatNumberVal, where Dash shows -1,500 and Bracket shows (1,500).
    ''' </summary>
    Public Enum NegativeShowType '負數表示
        Dash = 1
        Bracket = 2
    End Enum

    ''' <summary>
    ''' Chooses what FormatNumberVal returns for a zero value or an empty result: "0", "-" or an
    ''' empty string.
    ''' </summary>
    Public Enum ZeroShowType
        Zero = 0
        Dash = 1
        Empty = 2
    End Enum
End Class
End Namespace
