Imports MT2491

''' <summary>
''' The stand-in client runs the program's given SQL, and the module's lookups read
''' the masters.
''' </summary>
Public Class StartTest

    Public Sub New()
        subStart()
    End Sub

    <Fact>
    Public Sub Fncテーブル初期設定_ListsEveryProductColourAndSize_WithMsg87ForAMissingProduct()
        ' The test starts from subPara_new's conditions, with gblnItemTenpo on and gblnAllTenpo
        ' off.
        gFrm集計明細.subPara_new()
        gblnItemTenpo = True
        gblnAllTenpo = False
        gdtbMain.Clear()

        Assert.True(gfrmMain.Fncテーブル初期設定())

        ' Each row is joined as store/product/colour/name/price/flags, the four SIZE_n_FLAG values
        ' side by side. For example, A001 白 at store 1 has SYOHN rows for sizes 1 and 2, which
        ' gives 1100.
        Dim strRows As IEnumerable(Of String) = gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) String.Join("/", r("TENPO"), r("HINBAN"), r("COLOR_NM"), r("HINBAN_NM"), r("UKIN"), CStr(r("SIZE_1_FLAG")) & CStr(r("SIZE_2_FLAG")) & CStr(r("SIZE_3_FLAG")) & CStr(r("SIZE_4_FLAG"))))
        ' Row order is not asserted, so the rows are sorted by ordinal before comparing. C003 has
        ' no HINBAN row and takes 名称不明.
        Assert.Equal(New String() {"1/A001/白/ポロシャツ/3200/1100", "1/A001/黒/ポロシャツ/3500/0100", "1/B002/白/ジャケット/9000/0010",
                                   "1/C003/白/＊＊＊名称不明＊＊＊/1000/0001", "2/A001/白/ポロシャツ/3000/1000"}, strRows.OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub Fncテーブル初期設定_JoinsBumonFor分類_AndTakesTheStoreList()
        gFrm集計明細.subPara_new()
        ' 分類 20 is reached through BUMON: only bumon 200 lies in 分類 20, and only B002 is in bumon
        ' 200. With the store list limited to {1}, that leaves one row.
        gFrm集計明細.gPara基本(5).blnWhereFlag = True
        gFrm集計明細.gPara基本(5).lngFrom = 20
        gFrm集計明細.gPara基本(5).lngTo = 20
        gFrm集計明細.gPara基本(3).blnWhereFlag = True
        gFrm集計明細.mblnTenpoFree = True
        gFrm集計明細.mintTENPO_Free_MAX = 1
        gFrm集計明細.mudtTENPO_SET = New Integer() {1}
        gblnItemTenpo = True
        gblnAllTenpo = False
        gdtbMain.Clear()

        Assert.True(gfrmMain.Fncテーブル初期設定())

        Assert.Equal(New String() {"1/B002"}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & "/" & r("HINBAN")))
    End Sub

    <Fact>
    Public Sub NameLookups_GiveTheName_OrMsg87ForAnUnknownCode()
        Const C_不明 As String = "＊＊＊名称不明＊＊＊"
        Assert.Equal({"渋谷店", C_不明}, {gFnc店舗名称取得(1), gFnc店舗名称取得(99)})
        Assert.Equal({"婦人", C_不明}, {gFnc部門名称取得(200), gFnc部門名称取得(999)})
        ' Code 1 is not a MAKER code, so it gives 名称不明.
        Assert.Equal({"メーカーＢ", C_不明}, {gFncメーカー名称取得(901), gFncメーカー名称取得(1)})
        Assert.Equal({"雑貨", C_不明}, {gFnc分類名称取得(20), gFnc分類名称取得(30)})
        Assert.Equal({"ジャケット", C_不明}, {gFnc品番名称取得("B002"), gFnc品番名称取得("C003")})
        Assert.Equal({"黒", C_不明}, {gFncカラー名称取得(2), gFncカラー名称取得(9)})
    End Sub

    <Fact>
    Public Sub Fncサイズ割当項目取得_ReadsCodeLists_AndNameLists()
        Try
            ' The size-1 list becomes "1, 7", with a space to be trimmed, and SUB 142 gets VALUE1
            ' 6, which must end up in gIntSizeOther.
            subExec("UPDATE SNAME SET NM2 = '1, 7' WHERE MAIN = 999 AND SUB = 131;" &
                    "INSERT INTO SNAME VALUES (1,999,142,NULL,NULL,6)")
            gintSize_Select = 0
            Assert.True(gfrmMain.Fncサイズ割当項目取得())
            Assert.Equal({1, 7}, gSizeData(1).intSIZE)
            ' The titles come from the even SUBs 130 to 140, one for each size slot.
            Assert.Equal({"Ｓ", "Ｍ", "Ｌ", "ＬＬ", "3L", "F"}, gSizeData.Skip(1).Select(Function(s) s.strTITLE))
            Assert.Equal(6, gIntSizeOther)

            subExec("UPDATE SNAME SET NM2 = 's' WHERE MAIN = 999 AND SUB = 131; UPDATE SNAME SET NM2 = 'm ,Ｌ' WHERE MAIN = 999 AND SUB = 133")
            ' With gintSize_Select 1, NM2 is read as names: 's' comes out as "S", and "m ,Ｌ" as
            ' "M" and "Ｌ", so items are trimmed and half-width letters upper-cased.
            gintSize_Select = 1
            Assert.True(gfrmMain.Fncサイズ割当項目取得())
            Assert.Equal({"S"}, gSizeData(1).strSIZE)
            Assert.Equal({"M", "Ｌ"}, gSizeData(2).strSIZE)
        Finally
            ' Later tests depend on the seeded size table, so the seed and the size lists are
            ' restored even if an assertion fails.
            subExec(C_SEED)
            gintSize_Select = 0
            gfrmMain.Fncサイズ割当項目取得()
        End Try
    End Sub

End Class
