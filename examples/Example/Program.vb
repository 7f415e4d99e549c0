''' <summary>
''' Shows a few of the library's jobs; given the argument "options", opens the Options dialog
''' as its host would.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        If args.Length > 0 AndAlso args(0) = "options" Then
            Call New Options().ShowDialog()
            Return
        End If
        Console.WriteLine("Minguo date of 2024/03/05: " & DateTool.WDateToCDate("2024/03/05"))
        Console.WriteLine("Western date of 113/3/5:   " & DateTool.CDateToWDate("113/3/5"))
        Console.WriteLine("Last day of February 113:  " & DateTool.GetMonthFinishDate(113, 2))
        Console.WriteLine("105 in Chinese numerals:   " & NumTool.WNumToCNum(105))
        Console.WriteLine("10050 in words:            " & NumTool.WNumToChtNum(10050))
        Console.WriteLine("1234567.891 formatted:     " & NumTool.FormatNumberVal("1234567.891", 2))
        Console.WriteLine("MD5 of ""abc"":              " & EncryptTool.EncodeMD5("abc"))
        Console.WriteLine("AES round trip:            " & New EncryptTool().DecryptDataByAES(New EncryptTool().EncryptDataByAES("secret")))
        Console.WriteLine("GCD and LCM of 12 and 18:  " & NumTool.GreatestCommonDivisor(12, 18) & ", " & NumTool.LeastCommonMultiple(12, 18))
    End Sub
End Module
