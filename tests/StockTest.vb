Imports System.IO
Imports MT2491

''' <summary>
''' The stock aggregation under the program's conditions, and the CSV job.
''' </summary>
Public Class StockTest

    Public Sub New()
        subStart()
    End Sub

    ''' <summary>
    ''' F8's work after the save dialog: the aggregation, then the CSV writers, into a file.
    ''' </summary>
    Private Function fncCSV() As String()
        gobjCommDB.mstrCSV_Write_File_Name = Path.Combine(Path.GetTempPath(), "MT2491_test.csv")
        ' The aggregation must run first, and the head writer before the item writer; each must
        ' return True.
        fncCall("subプリント実行処理")
        Assert.True(CBool(fncCall("fncCSV_Write_Head")))
        Assert.True(CBool(fncCall("fncCSV_Write_Item")))
        Return File.ReadAllLines(gobjCommDB.mstrCSV_Write_File_Name, Text.Encoding.GetEncoding("Shift_JIS"))
    End Function

    ''' <summary>
    ''' Amounts come from ZAIKO's signed sums, not from price times count: 白 at store 1 is 33,800 =
    ''' 30,000 − 9,000 + 12,800, for kinds 1, 11 and 7.
    ''' </summary>
    Private Shared ReadOnly mstrHead() As String = {"品番カラーサイズ別在庫問合せ(MT2491)", "店舗,店舗名称,品番,商品名,色,上代,Ｓ,Ｍ,Ｌ,ＬＬ,3L,F,合計枚数,合計金額(上代),合計金額(下代)"}
    Private Shared ReadOnly mstrStores() As String = {"1,渋谷店,A001,ポロシャツ,白,3200,7,4,0,0,0,0,11,33800,22000",
                                                      "1,渋谷店,A001,ポロシャツ,黒,3500,0,5,0,0,0,0,5,17500,10000",
                                                      "2,新宿店,A001,ポロシャツ,白,3000,6,0,0,0,0,0,6,18000,12000"}
    ''' <summary>
    ''' The total rows have an empty store column; 白 adds both stores: 13 = 7 + 6 and 51,800 =
    ''' 33,800 + 18,000.
    ''' </summary>
    Private Shared ReadOnly mstrTotal() As String = {",店舗合計,A001,ポロシャツ,白,3200,13,4,0,0,0,0,17,51800,34000",
                                                     ",店舗合計,A001,ポロシャツ,黒,3500,0,5,0,0,0,0,5,17500,10000"}

    <Fact>
    Public Sub CSV_WritesEachStoreAndTheTotal_LeavingOutZeroStock_UnlessAskedFor()
        ' By default B002 and C003 net to zero and are left out.
        Assert.Equal(mstrHead.Concat(mstrStores).Concat(mstrTotal), fncCSV())

        gFrmプリント範囲.chk1_2.Checked = False
        gFrmプリント範囲.rbn1_2.Checked = True
        ' With rbn1_2 set, zero rows appear after store 1's A001 rows, and with chk1_2 cleared
        ' there are no total rows.
        Assert.Equal(mstrHead.Concat(mstrStores.Take(2)).Concat({"1,渋谷店,B002,ジャケット,白,9000,0,0,0,0,0,0,0,0,0",
                                                                 "1,渋谷店,C003,＊＊＊名称不明＊＊＊,白,1000,0,0,0,0,0,0,0,0,0"}).Concat(mstrStores.Skip(2)), fncCSV())
    End Sub

    <Fact>
    Public Sub CSV_GoesByColourAndSizeNames_WhenSNAMESaysSo()
        Try
            ' SUBs 49 and 50 set to 1 switch colours and sizes to name matching. The size lists
            ' become s, M, L and LL, the names SYOHN uses, so the CSV must match the code-based
            ' one.
            subExec("UPDATE SNAME SET NM2 = 's' WHERE MAIN = 999 AND SUB = 131; UPDATE SNAME SET NM2 = 'M' WHERE MAIN = 999 AND SUB = 133;" &
                    "UPDATE SNAME SET NM2 = 'L' WHERE MAIN = 999 AND SUB = 135; UPDATE SNAME SET NM2 = 'LL' WHERE MAIN = 999 AND SUB = 137;" &
                    "INSERT INTO SNAME VALUES (1,999,49,NULL,NULL,1),(1,999,50,NULL,NULL,1)")
            subReload()
            ' The product is 1 only when both modes read as 1.
            Assert.Equal(1, gintColor_Select * gintSize_Select)
            Assert.Equal(mstrHead.Concat(mstrStores).Concat(mstrTotal), fncCSV())
        Finally
            subExec(C_SEED)
            subReload()
        End Try
    End Sub

    ''' <summary>
    ''' What Load reads from SNAME, read again, with the work tables made anew for it.
    ''' </summary>
    Private Sub subReload()
        gintColor_Select = CInt(fncSNAME(49))
        gintSize_Select = CInt(fncSNAME(50))
        Assert.True(gfrmMain.Fncサイズ割当項目取得())
        ' The tables are made anew so that subMainDataTable_Set sets them up from nothing for the
        ' changed modes.
        gdtbMain = New DataTable
        gdtbHinban = New DataTable
        fncCall("subMainDataTable_Set")
    End Sub

    Private Function fncSNAME(ByVal lngSub As Long) As Decimal
        gobjSNAME.mudtSNAME(0).mintKAISYA = 1
        gobjSNAME.mudtSNAME(0).mintMAIN = 999
        gobjSNAME.mudtSNAME(0).mlngSUB = lngSub
        ' A lookup that finds nothing gives 0, which reads as mode 0.
        Return If(gobjSNAME.fncその他名_get(), gobjSNAME.mudtSNAME(0).mdecVALUE1, 0D)
    End Function

    ''' <summary>
    ''' Runs the program's stock fetch for the dialog as it stands, and gives the aggregated rows
    ''' as "store/product/colour/size=count".
    ''' </summary>
    Private Function fnc集計(Optional ByVal lngDate As Long = 20261216) As String()
        ' The private base date is written directly; the default 20261216 leaves out the 20261220
        ' row.
        GetType(mFrmMT2491).GetField("mlngDate_S", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(gfrmMain, lngDate)
        ' The work tables are cleared so that each call aggregates from empty.
        gdtbMain.Clear()
        gdtbHinban.Clear()
        Assert.True(CBool(fncCall("Fnc在庫取得")))
        Return gFrm集計明細.gudtOutTable_1.Rows.Cast(Of DataRow).Select(Function(r) String.Join("/", r("GTENPO"), r("GHINBAN"), r("GCOLOR"), r("GSIZE")) & "=" & CDec(r("TOT1_KOSU")).ToString("0")).ToArray
    End Function

    <Fact>
    Public Sub Aggregation_AppliesEachCondition_AndSignsEachKind()
        ' For example, 1/A001/1/1 = 10 (kind 1) − 3 (kind 11), and 1/A001/1/2 = 4 from kind 7.
        ' B002's 2 − 2 = 0 still stays as a row here.
        Dim strAll() As String = {"1/A001/1/1=7", "1/A001/1/2=4", "1/A001/2/2=5", "1/B002/1/3=0", "2/A001/1/1=6"}
        Assert.Equal(strAll, fnc集計())
        ' A base date of 20261231 takes in the 20261220 row: 5 + 50 = 55.
        Assert.Equal("1/A001/2/2=55", fnc集計(20261231)(2))

        With gFrmプリント範囲
            .txt店舗From.Text = "2"
            Assert.Equal(strAll.Skip(4), fnc集計())
            .txt店舗From.Text = "0"

            .txt分類From.Text = "20"
            .txt分類To.Text = "20"
            Assert.Equal({"1/B002/1/3=0"}, fnc集計())
            .txt分類From.Text = "0"
            .txt分類To.Text = "9999"

            ' Only B002 falls between B and C. C003 has no ZAIKO rows, so it never shows.
            .txt品番From.Text = "B"
            .txt品番to.Text = "C"
            Assert.Equal({"1/B002/1/3=0"}, fnc集計())
            .txt品番From.Text = ""
            .txt品番to.Text = "zzzzzzzzzzzzzzz"
        End With

        ' With gblnBumonZkubnNot2 set, B002 drops out; its bumon 200 has 2 in BUMON's last column.
        gblnBumonZkubnNot2 = True
        Assert.Equal(strAll.Take(3).Concat(strAll.Skip(4)), fnc集計())
        gblnBumonZkubnNot2 = False

        ' Supplier 500 is not picked and 600 is, so only B002, from supplier 600, remains.
        gudt項目Data(7).mintFlag = 10
        With gFrmプリント範囲.gFrm仕入選択
            .mintSiire_Max = 2
            .mudtSiire_SET = {New Frmプリント範囲.選択項目 With {.intCd = 500}, New Frmプリント範囲.選択項目 With {.intCd = 600, .blnSEL = True}}
        End With
        Assert.Equal({"1/B002/1/3=0"}, fnc集計())
        gudt項目Data(7).mintFlag = 1
    End Sub

End Class
