Imports System.IO
Imports System.Drawing.Printing
Imports DataDynamics.ActiveReports.Document
Imports MT2491

''' <summary>
''' The stock report: shown, written to PDF and printed through mFrmRptPrint's engine, and its
''' rules for lines, zero stock and totals.
''' </summary>
Public Class ReportTest

    ''' <summary>
    ''' subStart runs the program only on its first call, but on every call it puts back the
    ''' dialog's base date, both store boxes and the zero-stock choice. Changes that one test makes
    ''' to these do not reach the next.
    ''' </summary>
    Public Sub New()
        subStart()
    End Sub

    ''' <summary>
    ''' A page's texts, a line for each height, left to right, with "━" where a thick rule closes
    ''' the line.
    ''' </summary>
    Private Shared Function fncLines(ByVal pg As Page) As String()
        ' Only horizontal lines (Y1 = Y2) of weight 2 or more count as thick rules; thin lines and
        ' vertical lines never mark a line.
        Dim lstThick As List(Of PageItem) = pg.Items.Where(Function(itm) itm.IsLine AndAlso itm.Weight >= 2 AndAlso itm.Y1 = itm.Y2).ToList
        ' Texts are grouped by their top, rounded to two decimals, so items of one printed line
        ' fall together. Blank texts and line items are dropped. A group gets "━" when a thick
        ' rule lies below its first item's top and at most 0.001 below that item's bottom.
        Return pg.Items.Where(Function(itm) Not itm.IsLine AndAlso itm.Text <> "").GroupBy(Function(itm) Math.Round(itm.Bounds.Top, 2)).OrderBy(Function(g) g.Key).
            Select(Function(g) String.Join("|", g.OrderBy(Function(itm) itm.Bounds.Left).Select(Function(itm) itm.Text.Trim)) &
                               If(lstThick.Any(Function(lin) lin.Y1 > g.First.Bounds.Top AndAlso lin.Y1 <= g.First.Bounds.Bottom + 0.001), "━", "")).ToArray
    End Function

    Private Function fncReport() As Document
        ' The report is built from what subプリント実行処理 aggregates, so that call must come before the
        ' report is made.
        fncCall("subプリント実行処理")
        Dim rpt As New RptMT2491_Out
        ' Run lays out the pages; before it, Document holds none.
        rpt.Run()
        Return rpt.Document
    End Function

    ''' <summary>
    ''' Opens mFrmRptPrint for one print type, as the keys do, and gives what its viewer holds.
    ''' </summary>
    Private Function fncPrintForm(ByVal intType As Integer) As Document
        Dim frm As New mFrmRptPrint
        Dim doc As Document = Nothing
        ' gintPrintType must be set before ShowDialog, because the form reads it to decide what to
        ' do; in these tests 1 shows the viewer and 3 writes the PDF file.
        fncCall("subプリント実行処理")
        gintPrintType = intType
        If intType = 1 Then
            ' Only type 1 leaves the form open, so a timer takes the private mViewer's document
            ' and closes the form; for other types doc stays Nothing.
            subWhenShown(Function() frm, Sub()
                                  doc = CType(GetType(mFrmRptPrint).GetField("mViewer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DataDynamics.ActiveReports.Viewer.Viewer).Document
                                  frm.Close()
                              End Sub)
        End If
        ' ShowDialog blocks until the form closes; the timer ticks on this same thread inside the
        ' modal loop.
        frm.ShowDialog()
        Return doc
    End Function

    <Fact>
    Public Sub F5_ShowsTheReportPagesInTheViewer()
        Dim doc As Document = fncPrintForm(1)
        Assert.Equal(1, doc.Pages.Count)
        Assert.Contains("店舗|1|渋谷店", fncLines(doc.Pages(0)))
        ' Sizes with no stock print nothing, so 白 shows only S 7 and M 4 and its total 11.
        Assert.Contains("A001|ポロシャツ|白|3,200|7|4|11", fncLines(doc.Pages(0)))
    End Sub

    <Fact>
    Public Sub F7_WritesThePagesToThePdfFile()
        gobjCommDB.mstrCSV_Write_File_Name = Path.Combine(Path.GetTempPath(), "MT2491_test.pdf")
        File.Delete(gobjCommDB.mstrCSV_Write_File_Name)
        fncPrintForm(3)
        Dim strPdf As String = Text.Encoding.ASCII.GetString(File.ReadAllBytes(gobjCommDB.mstrCSV_Write_File_Name))
        Assert.StartsWith("%PDF", strPdf)
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(strPdf, "/Type\s*/Page\b(?!s)").Count)
        Assert.Matches("/Subtype\s*/Image", strPdf)
    End Sub

    <Fact>
    Public Sub F6_SendsThePagesToThePrinter()
        Dim doc As Document = fncReport()
        Dim ctlPreview As New PreviewPrintController
        doc.Printer.PrintController = ctlPreview
        doc.Print()
        Assert.Equal(doc.Pages.Count, ctlPreview.GetPreviewPageInfo().Length)
    End Sub

    <Fact>
    Public Sub Report_PrintsAProductOverItsColours_WithTotals_AndTheStoreTotal()
        Dim strLines() As String = fncLines(fncReport().Pages(0))
        ' Store 1's total line sums both colours: M 9 = 4 + 5, total 16, 51,300 = 33,800 + 17,500,
        ' and 32,000 = 22,000 + 10,000.
        Assert.Equal({"店舗|1|渋谷店", "品番|商品名|色|上代|Ｓ|Ｍ|Ｌ|ＬＬ|3L|F|合計枚数|合計枚数|合計金額（上代）|合計金額（下代）",
                      "A001|ポロシャツ|白|3,200|7|4|11",
                      "黒|3,500|5|5|16|51,300|32,000━",
                      "店舗計|1|渋谷店|7|9|0|0|0|0|16|16|51,300|32,000━"}, strLines.SkipWhile(Function(s) s <> "店舗|1|渋谷店").Take(5))
        Assert.Equal({"店舗|店舗合計"}, strLines.Where(Function(s) s.StartsWith("店舗|店舗合計")))
        ' The grand total adds store 2's S 6: S 13 = 7 + 6, total 22 = 16 + 6, and 69,300 = 51,300
        ' + 18,000.
        Assert.Equal("店舗計|店舗合計|13|9|0|0|0|0|22|22|69,300|44,000━", strLines.Last)
        ' B002's count nets to zero, so it is left out while zero stock is left out.
        Assert.DoesNotContain(strLines, Function(s) s.StartsWith("B002"))

        ' Clearing chk1_2 drops the 店舗合計 part, and setting rbn1_2 brings in B002's zero line,
        ' which closes with a thick rule.
        gFrmプリント範囲.chk1_2.Checked = False
        gFrmプリント範囲.rbn1_2.Checked = True
        strLines = fncLines(fncReport().Pages(0))
        Assert.DoesNotContain(strLines, Function(s) s.Contains("店舗合計"))
        Assert.Contains("B002|ジャケット|白|9,000|0|0|0|0|0━", strLines)
    End Sub

    <Fact>
    Public Sub Report_HeadsAPickedStoreListWith自由選択_ForFlags10And11()
        With gFrmプリント範囲.gFrm店舗選択
            .mintTenpo_Max = 1
            ' Only store 2 is picked, so the store heading must name 新宿店 and not the first store.
            .mudtTENPO_SET = {New Frmプリント範囲.店舗選択項目 With {.intCd = 2, .blnTSEL = True}}
        End With
        Try
            For Each intFlag As Integer In {10, 11}
                gudt項目Data(1).mintFlag = intFlag
                Dim strLines() As String = fncLines(fncReport().Pages(0))
                Assert.Equal("店舗コード:|自由選択", strLines.First(Function(s) s.StartsWith("店舗コード")))
                Assert.Equal("店舗|2|新宿店", strLines.First(Function(s) s.StartsWith("店舗|")))
            Next
        Finally
            ' Later tests expect flag 1 here, so it is put back even when an assertion fails.
            gudt項目Data(1).mintFlag = 1
        End Try
    End Sub

End Class
