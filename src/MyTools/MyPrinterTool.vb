Imports System
Imports System.Drawing.Printing

Namespace MyTools
Public Class MyPrinterTool

  Private Sub SetAppDefPrinter(ByVal strPrinterName As String)
    Dim pprint As New PrintDocument
    pprint.PrinterSettings.PrinterName = strPrinterName
  End Sub

  '设置系统默认打印机,如果参数不正确,则返回False
  Private Function SetSysDefPrinter(ByVal strPrinter As String) As Boolean
    Dim wshNetwork As Object
    Dim pprint As New PrintDocument
    Dim bolRtnValue As Boolean
    Dim strDefaultPrinter As String = ""
    wshNetwork = Nothing
    Try
      wshNetwork = CreateObject("WScript.Network")
      ' A new PrintDocument starts on the system default printer, so its name is kept for
      ' restoring.
      strDefaultPrinter = pprint.PrinterSettings.PrinterName
      wshNetwork.SetDefaultPrinter(strPrinter)
      pprint.PrinterSettings.PrinterName = strPrinter
      ' IsValid is False when no installed printer has that name; the old default is then put
      ' back.
      bolRtnValue = pprint.PrinterSettings.IsValid
      If Not bolRtnValue Then
        wshNetwork.SetDefaultPrinter(strDefaultPrinter)
      End If
    Catch ex As Exception
      ' The default is restored only if the COM object was created before the failure.
      If wshNetwork IsNot Nothing Then wshNetwork.SetDefaultPrinter(strDefaultPrinter)
      bolRtnValue = False
    Finally
      wshNetwork = Nothing
      pprint = Nothing
    End Try
    Return bolRtnValue
  End Function

  Private Sub cmdSetDefPrinter_Click()
    SetDefaultPrinter("HP LaserJet 1100 (MS)")
  End Sub

  Private Sub SetDefaultPrinter(ByVal strPrinterName As String)
    Dim WordApp As Object
    ' Creation comes before On Error Resume Next, so a missing application still raises an
    ' exception.
    WordApp = CreateObject("Word.Application")
    ' Errors are passed over from here on, so the word processor always quits.
    On Error Resume Next
    WordApp.ActivePrinter = strPrinterName
    WordApp.ActiveDocument.Close(False)
    WordApp.Quit()
    WordApp = Nothing
  End Sub
End Class
End Namespace
