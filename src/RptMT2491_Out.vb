' Prints an order report in ActiveReports from the shared table gdtbMain, one detail line per row,
' grouped by store (TENPO) and product number (HINBAN). DataInitialize runs first: it fills the
' search-condition labels at the top of the page, registers every field and sets the header
' values. FetchData is then called once per detail record and walks gdtbMain with the class-level
' cursor mintI. It compares each row with its neighbours to find where a group starts and ends. It
' keeps running group totals in the mdecTotalHINBAN_* fields, and those totals are shown only on
' the group's last line. Detail_Format adds a store/product bookmark for each printed line.
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Public Class RptMT2491_Out

    '---------------------------------------------
    'ユーザ定義変数宣言部（モジュールレベル）
    '---------------------------------------------
    Dim mintI As Integer = 0               'データ取得処理カウンタ
	Dim i As Integer = 1                   'データ取得処理（内部明細用）カウンタ
	Dim mintGyo As Integer                'GrpHeaderの行
	Dim mintDataMax As Integer            'txtCOLORのなかにあるデータの数
	''' <summary>
	''' Evaluated when the report instance is created, not at DataInitialize, so gdtbMain must
	''' already be filled before the report object is constructed. It is the exclusive upper bound
	''' for the cursor mintI, which starts at 0 from its own initializer and is not reset anywhere
	''' in this class.
	''' </summary>
	Dim mintDitailMax As Integer = gdtbMain.Rows.Count       'Detailの行
	Dim mintMaxPage As Integer            '総ページ数
	Dim mintPage As Integer               '頁数
	Dim mbln1LinePrint As Boolean           '１行印刷済み
	''' <summary>
	''' Row currently being printed. It is set once per FetchData call and read again by every field
	''' assignment below it.
	''' </summary>
	Dim mRow_Main As DataRow             '取得レコード
    ''' <summary>
    ''' These three decimals carry quantity, sales-price and cost totals across FetchData calls.
    ''' They are zeroed on a group's first row and printed on its last row.
    ''' </summary>
    Dim mdecTotalHINBAN_KOSU As Decimal
    Dim mdecTotalHINBAN_UKEI As Decimal
    Dim mdecTotalHINBAN_DKEI As Decimal

    'データ取得（レポート側）
    Private Sub RptMT2491_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

		' Each call either prints the row at mintI and advances the cursor by one, or sets EOF and
		' returns. With the zero filter active, one call can skip several rows before it prints
		' one.
		Dim ldecTotalKOSU As Decimal
		'---------------------------------------------
		'ユーザ定義変数宣言部（ローカル）
		'---------------------------------------------
		Dim lintCnt As Integer '行数カウント用
		' Used twice. First it is the "row has a nonzero order" flag in the filter loop, then it
		' is reassigned as the "next row starts a new group" flag.
		Dim lblnNextPrint As Boolean
		Dim lblnBeforePrint As Boolean '２件前読込み用
        Dim lrowr_before As DataRow
        Dim lrowr_next As DataRow

		'予備処理
		lintCnt = 0
        '2015/11/17 ADD ﾃﾞｰﾀがない時（条件エラー等）はEOF=TRUE ここから ------------
        If (mintI > mintDitailMax - 1) Then
            eArgs.EOF = True
            Exit Sub
        End If
        '2015/11/17 ADD ﾃﾞｰﾀがない時（条件エラー等）はEOF=TRUE ここまで ------------


        If (gblnZeroOutput = False) Then
            '発注数0は印字しない場合
            lblnNextPrint = False
            ' Runs only when zero-quantity lines must be suppressed. It moves mintI forward until
            ' it reaches a row whose store and product have a nonzero KOSU in gdtbHinban, or until
            ' it runs out of rows.
            Do
                lrowr_next = gdtbMain.Rows(mintI)

                ' Linear search of gdtbHinban for every candidate row. VB's And does not
                ' short-circuit, so KOSU is converted with CDec on every row it visits, and a
                ' DBNull there throws.
                For lintCnt = 0 To gdtbHinban.Rows.Count - 1
                    '品番集計データから件数分ループ
                    Dim DataRowTemp As DataRow = gdtbHinban.Rows(lintCnt)
                    '品番集計データの店舗コード、品番が最終データと一致かつ発注数が0でない場合
                    If CInt(lrowr_next("TENPO")) = CInt(DataRowTemp("TENPO")) And _
                        CStr(lrowr_next("HINBAN")) = CStr(DataRowTemp("HINBAN")) And _
                        CDec(DataRowTemp("KOSU")) <> 0 Then
                        '印字フラグをON
                        lblnNextPrint = True
                        Exit For
                    End If
                Next
                ' The flag is never reset inside the loop, which is safe because it only turns
                ' True right before the loop is left.
                If lblnNextPrint = True Then
                    '印字フラグがONの時印字処理をする
                    Exit Do
                Else
                    '印字フラグがONでない場合カウンタを上げ、EOFならtrueでデータの最後
                    mintI = mintI + 1
                    ' No later row qualifies, so the report ends without printing this candidate.
                    If mintI > mintDitailMax - 1 Then
                        eArgs.EOF = True
                        Exit Sub
                    End If
                End If
            Loop
        End If

        '------------------------------------
        '　印字改行部
        '　（比較することによって改行を判断し印字制御）
        '------------------------------------
        mRow_Main = gdtbMain.Rows(mintI) '明細データ取得

        '現在の店舗・品番が変わった＝ブレークしたかのフラグ
        If mintI = 0 Then
            ' if first row then
            lblnBeforePrint = True
        Else
            ' The break test compares against the physically adjacent row in gdtbMain, using a
            ' numeric store compare and a string product compare. Example with rows
            ' (1,A),(1,A),(1,B): row 0 starts a group, row 1 does not, and row 2 does because its
            ' product differs.
            lrowr_before = gdtbMain.Rows(mintI - 1)
            ' calc break flag
            If CInt(mRow_Main("TENPO")) = CInt(lrowr_before("TENPO")) And _
                CStr(mRow_Main("HINBAN")) = CStr(lrowr_before("HINBAN")) Then
                lblnBeforePrint = False
            Else
                lblnBeforePrint = True
            End If
        End If

        '現在の店舗・品番が変わった＝ブレークしたかのフラグ
        If mintI = mintDitailMax - 1 Then
            ' if last row then
            lblnNextPrint = True
        Else
            ' Same rule looking forward. In the example (1,A),(1,A),(1,B), row 0 gets False, row 1
            ' gets True because the next product differs, and row 2 gets True because it is the
            ' last row. Totals are therefore printed on rows 1 and 2.
            lrowr_next = gdtbMain.Rows(mintI + 1)
            ' calc break flag
            If CInt(mRow_Main("TENPO")) = CInt(lrowr_next("TENPO")) And _
                CStr(mRow_Main("HINBAN")) = CStr(lrowr_next("HINBAN")) Then
                lblnNextPrint = False
            Else
                lblnNextPrint = True
            End If
        End If

        ' "####0" prints the store number with no thousands separator, so store 1234 becomes
        ' "1234" and sorts and prints without commas.
        Fields("TENPO_KEY").Value = Format(mRow_Main("TENPO"), "####0") '店舗ソート用キー設定
		Fields("TENPO").Value = mRow_Main("TENPO") '店舗
        ' Store code 99999 is treated as the all-stores total row. Its code cells are blanked and
        ' the label "店舗合計" is shown in both the group header and the detail.
        If CInt(mRow_Main("TENPO")) = 99999 Then
            Fields("H_TENPO_CD").Value = ""             'ヘッダー店舗CD
            Fields("H_TENPO_NM").Value = "店舗合計"     'ヘッダー店舗NM
            Fields("TENPO").Value = ""                  '店舗CD
            Fields("TENPO_NM").Value = "店舗合計"       '店舗NM
        Else
            Fields("H_TENPO_CD").Value = Format(mRow_Main("TENPO"), "####0") 'ヘッダー店舗CD
            Fields("H_TENPO_NM").Value = mRow_Main("TENPO_NM") 'ヘッダー店舗NM
            Fields("TENPO").Value = Format(mRow_Main("TENPO"), "####0") '店舗CD
            Fields("TENPO_NM").Value = mRow_Main("TENPO_NM") '店舗NM
        End If
        ' The product number is printed only on a group's first line. The resets here must happen
        ' before the additions further down, otherwise the previous group's totals would carry
        ' into this one.
        If lblnBeforePrint = True Then
            txtHINBAN.Visible = True
            Fields("HINBAN").Value = mRow_Main("HINBAN") '品番
            mdecTotalHINBAN_KOSU = 0
            mdecTotalHINBAN_UKEI = 0
            mdecTotalHINBAN_DKEI = 0
        Else
            txtHINBAN.Visible = False
        End If
        If lblnBeforePrint = True Then
            Fields("HINBAN_NM").Value = mRow_Main("HINBAN_NM") '品名
            ' Shift_JIS counts full-width characters as 2 bytes and half-width as 1. A name of 8
            ' full-width characters is 16 bytes, which is over 15, so it goes to the second
            ' textbox txtHINBAN_NM_2 instead of txtHINBAN_NM. Continuation lines hide both
            ' textboxes.
            If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(CStr(mRow_Main("HINBAN_NM"))) <= 15 Then
                txtHINBAN_NM.Visible = True
                txtHINBAN_NM_2.Visible = False
            Else
                txtHINBAN_NM.Visible = False
                txtHINBAN_NM_2.Visible = True
            End If
        Else
            txtHINBAN_NM.Visible = False
            txtHINBAN_NM_2.Visible = False
        End If
        Fields("COLOR_NM").Value = mRow_Main("COLOR_NM") 'カラー
        Fields("UKIN").Value = Format(mRow_Main("UKIN"), "####,##0") '売単価
        Fields("SIZE_1_KOSU").Value = Format(mRow_Main("SIZE_1_KOSU"), "####0") '発注数
        ' Each of the six size columns always receives its quantity, but the cell is shown only
        ' when that size's FLAG column is exactly 1. Any other flag value hides it.
        If CInt(mRow_Main("SIZE_1_FLAG")) = 1 Then
            txtSIZE_1_KOSU.Visible = True '発注数表示
        Else
            txtSIZE_1_KOSU.Visible = False '発注数表示
        End If
		Fields("SIZE_2_KOSU").Value = Format(mRow_Main("SIZE_2_KOSU"), "####0") '発注数
		If CInt(mRow_Main("SIZE_2_FLAG")) = 1 Then
			txtSIZE_2_KOSU.Visible = True '発注数表示
		Else
			txtSIZE_2_KOSU.Visible = False '発注数表示
        End If
        Fields("SIZE_3_KOSU").Value = Format(mRow_Main("SIZE_3_KOSU"), "####0") '発注数
        If CInt(mRow_Main("SIZE_3_FLAG")) = 1 Then
            txtSIZE_3_KOSU.Visible = True '発注数表示
        Else
            txtSIZE_3_KOSU.Visible = False '発注数表示
        End If
		Fields("SIZE_4_KOSU").Value = Format(mRow_Main("SIZE_4_KOSU"), "####0") '発注数
		If CInt(mRow_Main("SIZE_4_FLAG")) = 1 Then
			txtSIZE_4_KOSU.Visible = True '発注数表示
		Else
			txtSIZE_4_KOSU.Visible = False '発注数表示
		End If
        Fields("SIZE_5_KOSU").Value = Format(mRow_Main("SIZE_5_KOSU"), "####0") '発注数
        If CInt(mRow_Main("SIZE_5_FLAG")) = 1 Then
            txtSIZE_5_KOSU.Visible = True '発注数表示
        Else
            txtSIZE_5_KOSU.Visible = False '発注数表示
        End If
        Fields("SIZE_6_KOSU").Value = Format(mRow_Main("SIZE_6_KOSU"), "####0") '発注数
        If CInt(mRow_Main("SIZE_6_FLAG")) = 1 Then
            txtSIZE_6_KOSU.Visible = True '発注数表示
        Else
            txtSIZE_6_KOSU.Visible = False '発注数表示
        End If
        ' Line quantity is the sum of the six size quantities, including any size whose cell is
        ' hidden. Sizes 3, 0, 2, 0, 0, 1 give 6.
        ldecTotalKOSU = CDec(mRow_Main("SIZE_1_KOSU")) + CDec(mRow_Main("SIZE_2_KOSU")) + CDec(mRow_Main("SIZE_3_KOSU")) + CDec(mRow_Main("SIZE_4_KOSU")) + CDec(mRow_Main("SIZE_5_KOSU")) + CDec(mRow_Main("SIZE_6_KOSU"))
        Fields("GOUKEI_1_KOSU").Value = Format(ldecTotalKOSU, "####0") '発注数
        mdecTotalHINBAN_KOSU = mdecTotalHINBAN_KOSU + ldecTotalKOSU
        ' The group quantity total is shown only on the group's last line. Example: lines of 6 and
        ' 4 show nothing on the first line and "10" on the second.
        If lblnNextPrint = True Then
            txtGOUKEI_2_KOSU.Visible = True
            Fields("GOUKEI_2_KOSU").Value = Format(mdecTotalHINBAN_KOSU, "####0") 'カラー合計数
        Else
            txtGOUKEI_2_KOSU.Visible = False
            ' Lines that are not the last in their group get "0" in a hidden box, so no partial
            ' total is ever visible.
            Fields("GOUKEI_2_KOSU").Value = "0" 'カラー合計数
        End If

        ' Sales amounts are summed from the six size columns into the group total. The per-line
        ' amount is never printed, only the group total on the last line, formatted with thousands
        ' separators, so 1234567 prints as "1,234,567".
        mdecTotalHINBAN_UKEI = mdecTotalHINBAN_UKEI + (CDec(mRow_Main("SIZE_1_UKEI")) + CDec(mRow_Main("SIZE_2_UKEI")) + CDec(mRow_Main("SIZE_3_UKEI")) + CDec(mRow_Main("SIZE_4_UKEI")) + CDec(mRow_Main("SIZE_5_UKEI")) + CDec(mRow_Main("SIZE_6_UKEI")))
        If lblnNextPrint = True Then
            txtUKEI.Visible = True
            Fields("UKEI").Value = Format(mdecTotalHINBAN_UKEI, "####,###,##0") '売上金額
        Else
            txtUKEI.Visible = False
            Fields("UKEI").Value = "0" '売上金額
        End If
        ' Cost amounts follow the same pattern as the sales amounts: accumulated per group and
        ' printed only on the group's last line.
        mdecTotalHINBAN_DKEI = mdecTotalHINBAN_DKEI + (CDec(mRow_Main("SIZE_1_DKEI")) + CDec(mRow_Main("SIZE_2_DKEI")) + CDec(mRow_Main("SIZE_3_DKEI")) + CDec(mRow_Main("SIZE_4_DKEI")) + CDec(mRow_Main("SIZE_5_DKEI")) + CDec(mRow_Main("SIZE_6_DKEI")))
        If lblnNextPrint = True Then
            txtDKEI.Visible = True
            Fields("DKEI").Value = Format(mdecTotalHINBAN_DKEI, "####,###,##0")
        Else
            txtDKEI.Visible = False
            Fields("DKEI").Value = "0"
        End If
        
        ' A thick rule closes each group and a thin rule separates lines inside a group.
        If lblnNextPrint = True Then
            shpLineThick.Visible = True '太線
            shpLineThin.Visible = False '細線
        Else
            shpLineThick.Visible = False '太線
            shpLineThin.Visible = True '細線
        End If

        ' The cursor advances only after the row is fully written to the fields, so the next
        ' call's break tests see the correct previous row. The progress bar receives the count of
        ' rows consumed, including any skipped rows.
        mintI = mintI + 1
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)
        ' Tells the engine a record was produced. The end of data is signalled only by the EOF
        ' branches above.
        eArgs.EOF = False

    End Sub

    'トランザクション統計印字　標準統計印字

    '検索条件を印字へセット
    '---------------------------------------------
    'ID: sub検索条件設定処理
    '名称:
    '機能: 検索条件を印字へセット
    '引数: 共通引数
    '戻値: 無し

    '備考: 
    '---------------------------------------------
    Private Sub sub検索条件設定処理()

        '集計期間ハワークの作成
        Dim dtbTitle As New DataTable
        Dim dtvSort As DataView
        Dim drv As DataRowView
        Dim intMAX As Integer
        Dim strSORT As String
        Dim dtbTitleN As DataTable

        '検索条件格納処理(DataBの設定と最大数の取得)
        strSORT = " POSY "

        ' Gives the table its schema and column defaults before any condition rows are added.
        subdtbTilet_New_Set(dtbTitle)

        ' Sub検索条件格納 raises this once per row it adds, so afterwards it equals the row count minus
        ' one. Three rows leave it at 2, and no rows leave it at -1, so the label loop runs zero
        ' times.
        intMAX = -1 '配列の要素１から始まるようにその一つ前を設定

        Sub検索条件格納(dtbTitle, intMAX)

        ' Sorting the default view by POSY and importing the rows into an empty clone yields a
        ' table whose physical row order is the POSY order. Sub検索条件設定 relies on this because it
        ' indexes rows by position.
        dtvSort = dtbTitle.DefaultView
        dtbTitleN = dtbTitle.Clone
        dtvSort.Sort = strSORT

        For Each drv In dtvSort
            dtbTitleN.ImportRow(drv.Row)
        Next

        ' The unsorted rows are discarded, and the sorted copy replaces the local reference.
        dtbTitle.Clear()
        dtbTitle = dtbTitleN

        '検索条件設定
        Sub検索条件設定(dtbTitle, intMAX)

        '終了処理
        dtbTitle = Nothing

        'General.xmlから該当分類のデータだけ取得
        Dim i As Integer = C_ヘッダー1
        ' Column headings come from the shared header definitions at index C_ヘッダー1. The six size
        ' headings in between come from gSizeData(1) through gSizeData(6).
        lblH01.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
        lblH02.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        lblH03.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
        lblH04.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
        ' A size title of up to 10 Shift_JIS bytes, such as 5 full-width characters, keeps the
        ' 9.75 pt font. Six full-width characters are 12 bytes, so the heading drops to 8.25 pt to
        ' fit. The same test repeats for each of the six size headings.
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(1).strTITLE) <= 10 Then
            lblH05.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH05.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH05.Text = gSizeData(1).strTITLE
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(2).strTITLE) <= 10 Then
            lblH06.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH06.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH06.Text = gSizeData(2).strTITLE
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(3).strTITLE) <= 10 Then
            lblH07.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH07.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH07.Text = gSizeData(3).strTITLE
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(4).strTITLE) <= 10 Then
            lblH08.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH08.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH08.Text = gSizeData(4).strTITLE
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(5).strTITLE) <= 10 Then
            lblH09.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH09.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH09.Text = gSizeData(5).strTITLE
        If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(gSizeData(6).strTITLE) <= 10 Then
            lblH10.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75)
        Else
            lblH10.Font = New System.Drawing.Font("ＭＳ ゴシック", 8.25)
        End If
        lblH10.Text = gSizeData(6).strTITLE

        lblH11.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5
        lblH12.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm6
        lblH13.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm7
        lblH14.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm8

    End Sub
    'タイトル(dtbTitle)No.4
    '---------------------------------------------
    'ID: subdtbTilet_New_Set
    '名称: 帳票条件一覧テーブル初化処理
    '機能: 帳票条件一覧テーブルカラムのスキーマ定義
    '引数: ByRef  dtbtitle as datatable (データーテーブル)

    '戻値: なし
    '備考: 処理起点 作成者
    '---------------------------------------------
    Private Sub subdtbTilet_New_Set(ByRef dtbtitle As DataTable)

        ' Clear removes rows only, not columns. Because the columns are then added by name, the
        ' table passed in must not already have them, or Add throws on the duplicate name.
        With dtbtitle
            'カラムを全てクリア
            .Clear()

            'タイトル
            .Columns.Add("NAME", GetType(String))
            ' The defaults mean that any value a condition row does not set prints as empty text,
            ' with POSY and TOFLAG at 0. A TOFLAG of 0 keeps the "to" labels hidden.
            .Columns("NAME").DefaultValue = ""
            '読込み時のデータOUT帳票一覧格納列名
            .Columns.Add("POSY", GetType(Integer))
            .Columns("POSY").DefaultValue = 0

            'タイトル FROM
            .Columns.Add("FROM", GetType(String))
            .Columns("FROM").DefaultValue = ""
            'タイトル  TO
            .Columns.Add("To", GetType(String))
            ' The column is named "To", while later code writes "TO". DataColumnCollection falls
            ' back to a case-insensitive name match, so both refer to this column.
            .Columns("To").DefaultValue = ""
            'タイトル  TOのフラグ
            .Columns.Add("TOFLAG", GetType(Integer))
            .Columns("TOFLAG").DefaultValue = 0
        End With

    End Sub
    '---------------------------------------------
    'ID: Sub検索条件格納
    '名称: 検索条件表示格納処理
    '機能: 配列変数へ検索条件表示の格納
    '引数: ByRef  dtbTitle as datatable を変更し戻す変数 
    '      ByRef intJ as integer 設定した配列の最大数js

    '戻値: なし
    '         
    '備考: '処理起点 作成者
    '---------------------------------------------
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)
        '検索条件パッケージの作成
        Dim drRowSearch As DataRow
        ' Walks item indexes 1 to 23 and, for each index matching one of the seven condition
        ' constants, appends rows built from the print-range form's settings and text boxes.
        ' Indexes that match no constant add nothing. intJ is raised once per appended row, so one
        ' index can add two rows.
        Dim i As Integer


        With dtbTitle
            For i = 1 To 23
                Select Case i
                    Case C_店舗 '店舗
                        ' The store row is added when the store item is enabled or when the INI
                        ' store setting is anything other than 99999, which is treated as "all
                        ' stores". In the single-store case, TO and TOFLAG keep their defaults, so
                        ' only the "from" value prints.
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Or (gintIni処理店舗 <> 99999) Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt店舗From.Text 'タイトル FROM
                            If gintIni処理店舗 = 99999 Then
                                drRowSearch.Item("TO") = gFrmプリント範囲.txt店舗To.Text 'タイトル TO
                                drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag
                            End If
                            .Rows.Add(drRowSearch)
                        End If
                        ' Flag values 10 and 11 add a separate row reading "自由選択" with no range.
                        ' For the store item this can be a second row for the same index, next to
                        ' the one added above.
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 10 Or gFrmプリント範囲.gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = "自由選択"
                            drRowSearch.Item("TO") = ""
                            drRowSearch.Item("TOFLAG") = 0 'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                    Case C_日付 '日付
                        ' For the date item, the range end is recorded, with TOFLAG forced to 1,
                        ' only when the form's "to" date box is visible. Otherwise the row prints
                        ' only the "from" date.
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt日付From.Text 'タイトル FROM
                            If gFrmプリント範囲.txt日付To.Visible = True Then
                                drRowSearch.Item("TO") = gFrmプリント範囲.txt日付To.Text 'タイトル TO
                                drRowSearch.Item("TOFLAG") = 1 'タイトル  TOのフラグ
                            End If
                            .Rows.Add(drRowSearch)
                        End If
                    Case C_分類 '分類
                        ' Category, department, supplier, maker and product rows copy both ends of
                        ' the range. TOFLAG comes from the item settings, so whether the "to" part
                        ' prints is decided there.
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt分類From.Text 'タイトル FROM
                            drRowSearch.Item("TO") = gFrmプリント範囲.txt分類To.Text 'タイトル TO
                            drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                    Case C_部門 '部門
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt部門From.Text 'タイトル From
                            drRowSearch.Item("TO") = gFrmプリント範囲.txt部門To.Text 'タイトル To
                            drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 10 Or gFrmプリント範囲.gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY

                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = "自由選択"
                            drRowSearch.Item("TO") = ""
                            drRowSearch.Item("TOFLAG") = 0  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                    Case C_仕入先 '仕入先
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt仕入先From.Text 'タイトル From
                            drRowSearch.Item("TO") = gFrmプリント範囲.txt仕入先To.Text 'タイトル To

                            drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 10 Or gFrmプリント範囲.gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY

                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = "自由選択"
                            drRowSearch.Item("TO") = ""
                            drRowSearch.Item("TOFLAG") = 0  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If

                    Case C_メーカー 'メーカー
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY
                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txtメーカーFrom.Text 'タイトル From
                            drRowSearch.Item("TO") = gFrmプリント範囲.txtメーカーTo.Text 'タイトル To

                            drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 10 Or gFrmプリント範囲.gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY

                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = "自由選択"
                            drRowSearch.Item("TO") = ""
                            drRowSearch.Item("TOFLAG") = 0  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                        'カスタム検索
                    Case C_品番 '商品
                        If gFrmプリント範囲.gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drRowSearch = dtbTitle.NewRow
                            drRowSearch.Item("POSY") = gFrmプリント範囲.gudt項目Data(i).mintPosY

                            drRowSearch.Item("NAME") = Replace(gFrmプリント範囲.gudt項目Data(i).mstrName, "*", "") 'タイトル
                            drRowSearch.Item("FROM") = gFrmプリント範囲.txt品番From.Text 'タイトル From
                            drRowSearch.Item("TO") = gFrmプリント範囲.txt品番to.Text 'タイトル To

                            drRowSearch.Item("TOFLAG") = gFrmプリント範囲.gudt項目Data(i).mintToTxtFlag  'タイトル  TOのフラグ
                            .Rows.Add(drRowSearch)
                        End If
                End Select
            Next
        End With

    End Sub

    '--------------------------------------------
    'ID: Sub検索条件設定
    '名称: 検索条件表示設定処理
    '機能: 配列変数に書き込まれた検索条件を印字へセット
    '引数: byval dtbTitle as datatable 表示パッケージ
    '      byval intMAX as integer つくった最大数
    '戻値: なし

    '備考: '処理起点 作成者
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)

        ' Copies the sorted condition rows into the seven fixed label groups lbl1 through lbl7, in
        ' order. Row 0 fills group 1, row 1 fills group 2, and so on, whatever item each row came
        ' from. Rows at index 7 or above set no label.
        Dim i As Integer

        For i = 0 To intmax
            Dim drData As DataRow
            drData = dtbTitle.Rows(i)

            ' The case comments name items, but the slot is chosen purely by sorted position. If
            ' the date item is disabled, the next enabled item by POSY moves into the group 2
            ' labels.
            Select Case i
                Case 0 '店舗
                    ' The separator and "to" label are shown only when TOFLAG is 1. They are never
                    ' hidden here, so their default visibility comes from the report layout.
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl1Kara.Visible = True 'From To 分ける場合のカラ
                        lbl1To.Visible = True
                        lbl1To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl1.Visible = True
                    lbl1From.Visible = True
                    lbl1.Text = drData.Item("NAME") 'タイトル名設定
                    lbl1From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 1 '日付
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl2Kara.Visible = True 'From To 分ける場合のカラ
                        lbl2To.Visible = True
                        lbl2To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl2.Visible = True
                    lbl2From.Visible = True
                    lbl2.Text = drData.Item("NAME") 'タイトル名設定
                    lbl2From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 2 '分類
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl3Kara.Visible = True 'From To 分ける場合のカラ
                        lbl3To.Visible = True
                        lbl3To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl3.Visible = True
                    lbl3From.Visible = True
                    lbl3.Text = drData.Item("NAME") 'タイトル名設定
                    lbl3From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 3 '部門
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl4Kara.Visible = True 'From To 分ける場合のカラ
                        lbl4To.Visible = True
                        lbl4To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl4.Visible = True
                    lbl4From.Visible = True
                    lbl4.Text = drData.Item("NAME") 'タイトル名設定
                    lbl4From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 4 '仕入先
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl5Kara.Visible = True 'From To 分ける場合のカラ
                        lbl5To.Visible = True
                        lbl5To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl5.Visible = True
                    lbl5From.Visible = True
                    lbl5.Text = drData.Item("NAME") 'タイトル名設定
                    lbl5From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 5 'メーカー
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl6Kara.Visible = True 'From To 分ける場合のカラ
                        lbl6To.Visible = True
                        lbl6To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl6.Visible = True
                    lbl6From.Visible = True
                    lbl6.Text = drData.Item("NAME") 'タイトル名設定
                    lbl6From.Text = drData.Item("FROM") 'タイトル  FROM設定
                Case 6 '商品
                    If CInt(drData.Item("TOFLAG")) = 1 Then
                        lbl7Kara.Visible = True 'From To 分ける場合のカラ
                        lbl7To.Visible = True
                        lbl7To.Text = drData.Item("TO") 'タイトル  TO設定
                    End If
                    lbl7.Visible = True
                    lbl7From.Visible = True
                    lbl7.Text = drData.Item("NAME") 'タイトル名設定
                    lbl7From.Text = drData.Item("FROM") 'タイトル  FROM設定
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Runs once before the first FetchData call. It registers the fields FetchData writes to, and
    ''' it fills the header fields and the search-condition labels.
    ''' </summary>
    Private Sub RptMT2491_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        'ADD start 20220306 If Print pages is only one page, show the Total page number automatically.
        If gintIniTotalPage = 1 Then
            ' When the page count is known to be 1, the total-page box uses a running summary over
            ' the whole report and the page-number controls are hidden, so only the total prints,
            ' with its label shifted left.
            Label6.Left = 6.501
            txtTotalPage.SummaryRunning = SummaryRunning.All
            '2011/12 障害261対応 Start
            txtPage.Visible = False
            Label5.Visible = False
        End If
        '2011/12 障害261対応 End

        '---------------------------------------------
        'テーブル内容の設定
        '---------------------------------------------
        '2015/11/17 UPD ----------ここから ----------
        '全データを取得して後で絞る

        sub検索条件設定処理()

        '---------------------------------------------
        'テーブル内容の設定
        '---------------------------------------------

        Fields.Add("PGMID")
        ' Fields must be registered before any assignment to them. The header values below and
        ' every FetchData call depend on this list being complete.
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("TITLE")
        Fields.Add("H_TENPO_CD")
        Fields.Add("H_TENPO_NM")
        Fields.Add("TENPO_KEY")
        Fields.Add("TENPO")
        Fields.Add("TENPO_NM")
        Fields.Add("HINBAN")
        Fields.Add("HINBAN_NM")
        Fields.Add("COLOR_NM")
        Fields.Add("UKIN")
        Fields.Add("SIZE_1_KOSU")
        Fields.Add("SIZE_2_KOSU")
        Fields.Add("SIZE_3_KOSU")
        Fields.Add("SIZE_4_KOSU")
        Fields.Add("SIZE_5_KOSU")
        Fields.Add("SIZE_6_KOSU")
        Fields.Add("GOUKEI_1_KOSU")
        Fields.Add("GOUKEI_2_KOSU")
        Fields.Add("UKEI")
        Fields.Add("DKEI")

        '---------------------------------------------
        '関連変数初期化
        '---------------------------------------------
        'データ取得処理用カウンタ初期化
        i = 0

        ' Resets page and line counters and the first-line flag. The read cursor mintI is not
        ' touched here.
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True
        '明細データ印字済チェックフラグ

        Fields("TITLE").Value = gHeaderTitle
        ' Header values come from shared settings. They are set once and stay the same on every
        ' page.
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER

        ' "#######0" prints the print sequence number as plain digits without separators.
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The literal Japanese text in the pattern is printed as is around the current date and
        ' time, to the second.
        Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        'プログレスバー設定
        gcntFP.mcntFPintPbar(0) = mintDitailMax
    End Sub
    '明細最終行のテキストボックス定義
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Adds a bookmark for every detail line. The backslash splits it into a store level and a
        ' product level in the report's bookmark tree. The product part reads the product textbox,
        ' whose bound field is assigned only on a group's first line.
        Me.Detail.AddBookmark("(店舗：" & Me.txtTENPO_KEY.Text & ")" & Me.lblH_TENPO_NM.Text & "\" & _
                              "(品番：" & Me.txtHINBAN.Text & ")" & Me.txtHINBAN_NM.Text)
    End Sub


End Class
