Imports DataDynamics.ActiveReports.Export.Pdf

''' <summary>
''' Report form: builds RptMT2491_Out from gdtbMain and runs it, then by gintPrintType shows it
''' in the viewer (1), prints it on gstrPrinterNm (2) or writes it to the PDF file chosen in
''' gobjCommDB (3). The module's gcntFP sits on it and shows the report's progress.
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Private ReadOnly mViewer As New DataDynamics.ActiveReports.Viewer.Viewer

    Public Sub New()
        MyBase.New()
        Me.Text = gstrPGMID + " " + gHeaderTitle
        Me.ClientSize = New Size(1180, 820)
        Me.StartPosition = FormStartPosition.CenterScreen
        mViewer.Dock = DockStyle.Fill
        Me.Controls.Add(mViewer)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim rpt As RptMT2491_Out

        gcntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(gcntFP)
        Me.Refresh()

        Try
            '//レポート作成（gdtbMain 作成後）
            rpt = New RptMT2491_Out
            rpt.Run()

            Select Case gintPrintType
                Case 1                                                          '表示
                    mViewer.Document = rpt.Document
                Case 2                                                          '即印字
                    rpt.Document.Printer.PrinterName = gstrPrinterNm
                    rpt.Document.Print()
                    Me.Close()
                Case 3                                                          'ＰＤＦ
                    Dim pdf As New PdfExport
                    pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                    Me.Close()
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
            Me.Close()
        End Try

    End Sub

    Private Sub mFrmRptPrint_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' gcntFP outlives this form, which is made anew for each key press.
        Me.Controls.Remove(gcntFP)
    End Sub

End Class
