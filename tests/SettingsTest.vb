Imports System.IO
Imports System.Text.RegularExpressions
Imports MT2491

''' <summary>
''' Key 17: the settings form keeps the report's printer in the screen definition and in
''' gstrPrinterNm.
''' </summary>
Public Class SettingsTest

    Public Sub New()
        subStart()
    End Sub

    ''' <summary>
    ''' Presses Shift+F5, picks strPrinter in the form that it opens, and presses OK or キャンセル.
    ''' </summary>
    Private Sub subSettings(ByVal strPrinter As String, ByVal blnOK As Boolean)
        ' The settings form is looked up on each tick, because it only exists once Shift+F5 has
        ' opened it.
        Dim fncForm As Func(Of Form) = Function() Application.OpenForms.OfType(Of FrmMT2491_設定).FirstOrDefault
        subWhenShown(fncForm, Sub()
                                  Dim frm As Form = fncForm()
                                  frm.Controls.OfType(Of ComboBox).First.SelectedItem = strPrinter
                                  CType(If(blnOK, frm.AcceptButton, frm.CancelButton), Button).PerformClick()
                              End Sub)
        ' The timer is armed before the key is pressed, since the key opens the form modally and
        ' returns only after it closes.
        subKey(Keys.F5 Or Keys.Shift)
    End Sub

    Private Function fncFile() As String
        ' The definition file is Shift_JIS, so reading it with another encoding would garble the
        ' printer name.
        Return File.ReadAllText(gstrAPL_PATH + gFrmプリント範囲.mstr画面定義_File, Text.Encoding.GetEncoding("Shift_JIS"))
    End Function

    Private Shared Function fncPrinter(ByVal strXml As String) As String
        ' For an empty element "<Xmlプリンター />" group 1 takes no part, so Value is "" and an empty
        ' printer reads as "".
        Return Regex.Match(strXml, "<Xmlプリンター>(.*)</Xmlプリンター>|<Xmlプリンター />").Groups(1).Value
    End Function

    <Fact>
    Public Sub OK_SavesThePrinterToTheDefinitionAndForF6_CancelLeavesBoth()
        Dim strBefore As String = fncFile()
        gstrPrinterNm = "試験プリンター"
        Try
            subSettings("試験プリンター", True)
            Assert.Equal("試験プリンター", fncPrinter(fncFile()))
            ' Without Singleline, ".*" stops at the line end, so this removes only the printer
            ' element's line; every other line of the file must come out unchanged.
            Assert.Equal(Regex.Replace(strBefore, "<Xmlプリンター.*", ""), Regex.Replace(fncFile(), "<Xmlプリンター.*", ""))

            ' キャンセル must leave both gstrPrinterNm and the file as they were, even though another
            ' printer was picked.
            subSettings("", False)
            Assert.Equal("試験プリンター", gstrPrinterNm)
            Assert.Equal("試験プリンター", fncPrinter(fncFile()))

            subSettings("", True)
            Assert.Equal("", gstrPrinterNm)
            Assert.Equal("", fncPrinter(fncFile()))
        Finally
            gstrPrinterNm = ""
        End Try
    End Sub

End Class
