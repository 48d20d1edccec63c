Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' Settings form of key 17: the report's printer. OK writes the choice into Xmlプリンター of the
''' screen definition file, keeping every other entry, and into gstrPrinterNm; キャンセル leaves
''' both as they are.
''' </summary>
Public Class FrmMT2491_設定
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DropDownList lets the user pick only a listed name, never type one.
    ''' </summary>
    Private ReadOnly mcmbPrinter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents mbtnOK As New Button With {.Text = "OK"}
    ''' <summary>
    ''' Its DialogResult closes the dialog with Cancel by itself, so no handler runs and neither the
    ''' file nor gstrPrinterNm changes.
    ''' </summary>
    Private ReadOnly mbtnCancel As New Button With {.Text = "キャンセル", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Text = "設定"
        Me.ClientSize = New Size(420, 120)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen

        '//プリンター一覧（空白は通常使うプリンター）
        mcmbPrinter.Items.Add("")
        For Each strName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            mcmbPrinter.Items.Add(strName)
        Next
        ' A saved name that is not among the installed printers is still offered, so the current
        ' setting stays selected and OK keeps it as it was; the blank first entry already covers
        ' an empty name.
        If Not mcmbPrinter.Items.Contains(gstrPrinterNm) Then
            mcmbPrinter.Items.Add(gstrPrinterNm)
        End If
        mcmbPrinter.SelectedItem = gstrPrinterNm

        mcmbPrinter.SetBounds(110, 20, 290, 24)
        mbtnOK.SetBounds(220, 70, 85, 30)
        mbtnCancel.SetBounds(315, 70, 85, 30)
        Me.Controls.Add(New Label With {.Text = "プリンター", .Location = New Point(20, 24), .AutoSize = True})
        Me.Controls.AddRange(New Control() {mcmbPrinter, mbtnOK, mbtnCancel})
        Me.AcceptButton = mbtnOK
        Me.CancelButton = mbtnCancel
    End Sub

    Private Sub mbtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnOK.Click

        Dim serializer As New XmlSerializer(GetType(mFrmMT2491.XmlData))
        Dim Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim strFile As String = gstrAPL_PATH + gFrmプリント範囲.mstr画面定義_File
        Dim udtXml As mFrmMT2491.XmlData

        '//画面定義のプリンターだけを書き換える
        Using sr As New StreamReader(strFile, Shift_JIS)
            udtXml = CType(serializer.Deserialize(sr), mFrmMT2491.XmlData)
        End Using
        udtXml.Xmlプリンター = CStr(mcmbPrinter.SelectedItem)
        ' The reader above is closed by now. This writer, with append False, empties the file as
        ' it opens, so reading after it would find nothing. Both sides use Shift_JIS so the
        ' Japanese text keeps its encoding.
        Using sw As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(sw, udtXml)
        End Using

        ' gstrPrinterNm and the OK result are set only after the write returns, so an exception
        ' while reading or writing leaves the global as it was.
        gstrPrinterNm = udtXml.Xmlプリンター
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

End Class
