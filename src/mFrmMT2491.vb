' Drives a stock inquiry by product number, colour and size: Load prepares the shared database and
' master objects, and Shown runs a print-range dialog modally and closes the form when that dialog
' returns. Screen items, check boxes, radio buttons and report headers come from a Shift_JIS XML
' file of comma-separated records. When that file is absent it is first written with built-in
' defaults, and it is then parsed into the shared gudt arrays that the dialog uses. Each F5 to F8
' key press in the dialog validates the inputs and turns them into filter parameters on gFrm集計明細.
' It then loads product master combinations into gdtbMain as type 1 rows and merges the summary
' form's aggregated rows into six size buckets as type 2 rows. The sorted gdtbMain is then used
' when mFrmRptPrint is shown or the CSV writer runs, and gdtbHinban holds per-store product totals
' that decide which rows are skipped when zero stock is excluded.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports clsCommDB
Imports Microsoft.VisualBasic

''' <summary>
''' Host form of the program: Main runs it, Load wires up the shared objects, and Shown hands
''' control to gFrmプリント範囲 as a modal dialog. Everything the user does afterwards arrives through
''' that dialog's events, and the form closes itself as soon as the dialog returns, which ends
''' Application.Run.
''' </summary>
Public Class mFrmMT2491

    ''' <summary>
    ''' True only when Load opened the database connection itself, and False when Load found
    ''' ModMT2491_Main.mcnnMate already open and reused it. FormClosed closes the connection only in
    ''' the first case, so a connection obtained elsewhere is left to that owner.
    ''' </summary>
    Private mblnDBOpen As Boolean '//DB接続フラグ

#Region "XML定義ＩＯ変数"
    ''' <summary>
    ''' Path relative to the start-up folder. subXml_画面定義_Read puts gstrAPL_PATH in front of it, and
    ''' Shown passes the same relative value on to the dialog. The path begins with a backslash, so
    ''' gstrAPL_PATH is expected to have none at its end.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT2491_品番カラーサイズ別在庫問合せ.xml"
    ''' <summary>
    ''' Full path, built on each read. subXML_NoFile writes its defaults to this path, so the read
    ''' must set it first.
    ''' </summary>
    Private mstrXml画面定義_File As String

    ''' <summary>
    ''' The same encoding is used for reading and for writing the definition file, so the Japanese
    ''' labels in a file written by subXML_NoFile read back unchanged.
    ''' </summary>
    Dim Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Serialized shape of the screen-definition file. XmlSerializer maps each field to an element
    ''' of the same name, so renaming a field changes the element it reads. Each field holds one
    ''' comma-separated record whose field positions are fixed by kind: item records go to
    ''' sub各項目定義変換処理, check-box and radio records to their own converters, and report-header records
    ''' to sub帳票ヘッダー項目定義変換処理. Xml名称 is only a column-name row and is never parsed.
    ''' </summary>
    Structure XmlData
        'XML定義データ
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xml年月日５ As String
        Dim Xml店舗１ As String
        Dim Xmlテンダー As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Filled either by deserializing the file or by subXML_NoFile; subXml_to_項目Data and Shown both
    ''' read it afterwards.
    ''' </summary>
    Public mXml画面定義 As XmlData
    ''' <summary>
    ''' Created once with the form and used for both Deserialize and Serialize of XmlData.
    ''' </summary>
    Dim serializer As New XmlSerializer(GetType(XmlData))
#End Region

#Region " 変数定義 "
    ''' <summary>
    ''' Count of aggregated rows from the last run. subプリント実行処理 resets it to 0, and Fnc在庫取得
    ''' increases it by the row count of gudtOutTable_1. While it is 0 or less, the Out handler
    ''' shows no output and writes no file, even when gdtbMain holds master rows.
    ''' </summary>
    Dim mdecRec_Cnt As Decimal = 0
    Dim mdecRec_Cnt_M As Decimal = 0
    Dim mdecRec_Cnt_T As Decimal = 0

    '//npduleで使用(コマンドライン値)
    Private mTxtBox As NNsTextBox.NnsTextBox                                    '//TextBoxオブジェクト
    Private mintTag As Integer                                                  '//制御クラスへ返すtag情報
    ''' <summary>
    ''' Raw command line, captured in Load before subXml_画面定義_Read runs. The last step of that read
    ''' splits it on commas into gudtCommandData(1) to (5).
    ''' </summary>
    Private mstrCommand As String                                               '//起動時のコマンド

    ''' <summary>
    ''' Set in Shown from the clsCommDB.dll version and gintSYS_TYPE; while it is True the F17
    ''' settings key stays disabled.
    ''' </summary>
    Private mblnModeASP As Boolean                                              'ASP版判定フラグ

    ''' <summary>
    ''' Reference date as a yyyymmdd number. subプリント実行処理 takes it from txt日付From with the slashes
    ''' removed, and it is passed as both ends of gPara基本(1).
    ''' </summary>
    Dim mlngDate_S As Long
    Dim mlngDate_E As Long

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread. Application.Run pumps
    ''' messages until this form closes, which happens right after the print-range dialog returns in
    ''' Shown.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New mFrmMT2491())
    End Sub

#End Region

    ''' <summary>
    ''' Runs once when the form closes. The operator, operator level and last CSV path are written
    ''' back into gobjCommDB.Xml初期設定 before psb共通終了, so that call sees this session's values. The
    ''' connection is closed only if this form opened it, and the global objects are released last
    ''' because the earlier steps still go through gobjCommDB.
    ''' </summary>
    Private Sub mFrmMT2491_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Format pads to five digits, so 42 becomes "00042"; the level is written with at least
        ' one digit.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()

        If mblnDBOpen = True Then               'データベース接続をloadされたフォームで行ったかどうか
            gobjCommDB.mcnnMate.Close()
        End If

        ' Released only after psb共通終了 and the connection close, because both of those use
        ' gobjCommDB.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjHinban = Nothing
        gobjSyohn = Nothing
        gobjSNAME = Nothing
        gobjSystm = Nothing

        '// フォームオブジェクト開放
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing


    End Sub

    ''' <summary>
    ''' Start-up sequence whose order matters. The start-up path must be set before pfc共通開始, and the
    ''' connection must exist before it is handed to the master objects. The SNAME flags must be
    ''' read before Fncサイズ割当項目取得 parses size lists by code or by name, and the command line must be
    ''' captured before the definition file is parsed. A failure in pfc共通開始, pfcDBOpen or the size
    ''' set-up ends the program with End.
    ''' </summary>
    Private Sub mFrmMT2491_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ProductVersion of this executable, shown later in header slot 2.
        gstrVER = "Ver " + Me.ProductVersion

        '共通部品開始処理
        '---------------------------------------------------------------------------------------
        gstrAPL_PATH = Application.StartupPath()
        ' Set before pfc共通開始, the next call made on gobjCommDB.
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '共通部品開始処理
        '---------------------------------------------------------------------------------------
        If gobjCommDB.pfc共通開始(Nothing) = False Then                                          '//初期処理
            ' End stops the whole program here rather than returning from Load.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        '//データベース接続が確立されていなかったら接続する
        If ModMT2491_Main.mcnnMate.State = ConnectionState.Closed Then

            ' Reached only when the module-level connection is still closed. gobjCommDB opens its
            ' own connection, which is then stored back in ModMT2491_Main so later checks see it
            ' open.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If

            ModMT2491_Main.mcnnMate = gobjCommDB.mcnnMate                                           '//メニューからDBオブジェクトへ
            ' Marks the connection as owned by this form, so FormClosed closes it.
            mblnDBOpen = True                                                   '//DB接続フラグをtrueに
        Else
            '// clsCommDBへDBインスタンスをセット
            gobjCommDB.mcnnMate = ModMT2491_Main.mcnnMate
            ' An already open connection belongs to whoever opened it, and FormClosed leaves it
            ' open.
            mblnDBOpen = False
        End If

        ' Each master helper and both dialogs get this same connection object, so every query in
        ' the program goes through the one connection.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate                                      '//更新系処理に使用
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers and dialogs also share the same gobjCommDB, so messages, logging and
        ' settings all come from one object.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gFrm集計明細.gobjCommDB = gobjCommDB

        ' System date and time are read once at start and kept in gintSTART_Date and
        ' gintSTART_Time.
        gobjCommDB.pfcGetSysdate()                                              'システム日付の取得
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '//data.iniから値を取得
        '---------------------------------------------------------------------------------------
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        ' The settings come back from gobjCommDB.Xml初期設定 as strings. CInt, CLng and CBool throw
        ' InvalidCastException on a value that is not numeric or boolean text, which would stop
        ' Load at that point.
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)                                '//複数起動の判断用
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH                             '//EXCEL用 チェック マクロファイル格納パス
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG '//ログの採集指定
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)

        '//商品名表示店舗(SNAME)の取得
        '---------------------------------------------------------------------------------------
        gintSyohnTenpoLock = 0
        ' Reads the SNAME record for the company with main 999 and sub 40, and its VALUE1 becomes
        ' gintSyohnTenpoLock; 0 stays when the record is missing. Fncテーブル初期設定 joins SYOHN rows to
        ' the store code when this is 0 and to store 0 otherwise.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get() = True Then
                gintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1
            End If
        End With
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        '//品番の従区の取得
        '---------------------------------------------------------------------------------------
        gintSENMON = 0
        ' Colour and size keys default to code mode (0) when their SNAME records, subs 49 and 50,
        ' are missing. A nonzero gintColor_Select makes the colour name the key column of
        ' gdtbMain. A nonzero gintSize_Select makes Fncサイズ割当項目取得 and Fncサイズ索引 match sizes by name
        ' instead of by code.
        gintColor_Select = 0
        gintSize_Select = 0

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            If .fncその他名_get() = True Then
                gintColor_Select = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            If .fncその他名_get() = True Then
                gintSize_Select = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        ' Sub 52 sets gintSENMON, which stays 0 when the record is missing.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 52
            If .fncその他名_get() = True Then
                gintSENMON = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        ' Must come after gintSize_Select is read, because that flag decides whether the size
        ' lists are parsed as numbers or as upper-case names. A False result has already shown its
        ' message, so the program simply ends.
        If Fncサイズ割当項目取得() = False Then
            End
        End If

        ' A nonzero VALUE1 in sub 97 turns this flag on, and Fnc在庫取得 hands it to gFrm集計明細 before
        ' each run.
        gblnBumonZkubnNot2 = False
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 97
            If .fncその他名_get() = True Then
                gblnBumonZkubnNot2 = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        '//XML定義ファイル読込
        '---------------------------------------------------------------------------------------

        mstrCommand = Command()

        ' Reads or creates the definition file and fills the item arrays. It also splits
        ' mstrCommand, which is why that value is set just above. On a read error it closes the
        ' form, but Load still carries on with the steps below.
        Call subXml_画面定義_Read()
        ' The system record is cleared, keyed by company and read; its HAJIME and SIME values from
        ' the first entry go to gint期首 and gint締日.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        ' After these values, Load defines the work-table columns with subMainDataTable_Set, which
        ' has to happen before any run adds rows.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME


        '//ワークテーブル設定
        '---------------------------------------------------------------------------------------
        subMainDataTable_Set()

    End Sub

    ''' <summary>
    ''' Handler for the dialog's ShownGo event, wired up in Shown. With a fixed processing store
    ''' (anything but 99999), the store item's mintToTxtFlag is cleared and the date text is
    ''' preselected, so typing replaces it.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()


        If gintIni処理店舗 <> 99999 Then
            gFrmプリント範囲.gudt項目Data(C_店舗).mintToTxtFlag = 0
            gFrmプリント範囲.txt日付From.SelectAll()
        End If

    End Sub

    ''' <summary>
    ''' Runs once, after the form first appears. It decides ASP mode, wires up the dialog's events,
    ''' gives the dialog the definition arrays, fills its header and function-key panels, and
    ''' presets the check boxes and radio buttons. It then blocks in ShowDialog, and the form closes
    ''' itself when the dialog returns.
    ''' </summary>
    Private Sub FrmMT2491_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Dim i As Integer
        Dim Info As FileVersionInfo

        'バージョン情報取得
        mblnModeASP = False
        Info = FileVersionInfo.GetVersionInfo(System.IO.Path.Combine(gstrAPL_PATH, "clsCommDB.dll"))
        If Val(Info.ProductVersion.Replace(".", "")) >= 2050 Then
            If gobjCommDB.gintSYS_TYPE = 1 Then
                mblnModeASP = True
            End If
        End If

        With gFrmプリント範囲

            '//イベントの定義
            AddHandler gFrmプリント範囲.Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out        '//イベント定義
            ' Out carries the pressed function-key constant into gFrmプリント範囲_Out, and ShownGo lets
            ' this form adjust the dialog after it appears. Both handlers run on this form while
            ' ShowDialog is blocking.
            AddHandler gFrmプリント範囲.Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo        '//イベント定義

            '//画面定義ファイル
            .mstr画面定義_File = mstr画面定義_File

            ' Assigning an array copies only the reference, so after each pair of lines the dialog
            ' and this program use the same array. Check-box and radio values set below through
            ' the dialog therefore also appear in the module's own gudt arrays.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' Takes the title record's Memo1 (position 17) with trailing spaces removed. The
            ' caption, and later the CSV and PDF file names, use this text with every full-width
            ' and half-width space removed.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID + Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'HED 共通ヘッダーの値の設定
            '---------------------------------------------------------------------------------------
            .CntHP.mcntHP_Init()
            ' Header panel slots: 0 title, 1 gstrName, 2 version, 3 to 8 the store, terminal and
            ' operator labels with their values, and 11 the printer. "####0" prints 7 as "7"; slot
            ' 8 is rewritten further down with "00000", so the operator then shows as "00007".
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' Printer slot 11 is overridden only when the definition names a printer; the default
            ' file writes an empty name.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            'FKeyPanelの各項目定義&表示
            '---------------------------------------------------------------------------------------
            .CntFP.mcntFP_Init()

            ' Each function key gets an enable flag, key caption, button caption and colours at
            ' its C_F index. 中止, 担当者 and 設定 start out disabled here, but the Fkey assignments
            ' further down enable them, with 設定 depending on ASP mode.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F中止) = False
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = Color.Red

            .CntFP.mcntFPintF_FUNC(C_F印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示

            .CntFP.mcntFPintF_FUNC(C_F即印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = True
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = True
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(C_F担当) = False
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            ' Copies flags 1 to 24 into the dialog's Fkey array, so mcntFPintF_FUNC must have at
            ' least 25 entries after mcntFP_Init.
            For i = 1 To 24
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next

            ' Mode 1 of cntsubFP_Disp; elsewhere in this form, mode 5 follows a change to
            ' mcntFPstrMsg and mode 6 follows a change to the progress values.
            .CntFP.cntsubFP_Disp(1)

            'フラグの初期化
            '---------------------------------------------------------------------------------------
            .mblnChk_Cancel = False
            ' From here on the operator is shown zero-padded, so 7 appears as "00007".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' Final key states: every listed key is enabled and F17 only outside ASP mode.
            ' subFkey_Function is called only after all of them are set.
            .Fkey(C_F終了) = True                                                      ' Ｆ１ ( 終 了 )

            .Fkey(C_F中止) = True                                                      ' Ｆ３ ( 中 止 )
            .Fkey(C_F印刷) = True                                                      ' Ｆ５ ( 表 示 )
            .Fkey(C_F即印刷) = True                                                      ' Ｆ６ ( 即印字 )
            .Fkey(C_FＰＤＦ) = True                                                      ' Ｆ７ ( ＰＤＦ )
            .Fkey(C_FＣＳＶ) = True                                                      ' Ｆ８ ( ＣＳＶ )
            .Fkey(C_F担当) = True                                                      ' Ｆ13 ( 担当者 )

            .Fkey(C_F設定) = Not (mblnModeASP)                                                      ' Ｆ17 ( 設定 )

            Call .subFkey_Function()

            ' Default store options: with gintIni処理店舗 = 99999 both entries of check-box group 1
            ' are ticked, otherwise only the first. The default definition labels these entries
            ' 個別店舗 and 店舗合計, and fnc実行条件チェック rejects a run when neither chk1_1 nor chk1_2 is
            ' ticked.
            If gintIni処理店舗 = 99999 Then
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = True
            Else
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = False
            End If

            ' Preselects the first entry of radio group 1. The default definition labels its
            ' entries 出力しない and 出力する for zero stock, and subプリント実行処理 reads rbn1_2 into
            ' gblnZeroOutput.
            .gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = False

            Call subCommand_処理()

            ' Blocks until the dialog closes. All work from this point on comes in through
            ' gFrmプリント範囲_Out and gFrmプリント範囲_ShownGo.
            .ShowDialog()

            ' Mono ignores Close on a disabled form, and this one is disabled from the designer.
            Me.Enabled = True
            ' Closing raises FormClosed, which saves settings and releases the global objects, and
            ' lets Application.Run in Main return.
            Me.Close()

        End With

    End Sub


    '*******************************************************************************************
    '*　機能：各ボタンごとの処理定義
    '*　引数：なし
    '*　戻値：なし
    '*******************************************************************************************
    Private Sub subCommand_処理()
    End Sub


#Region "制御１"

    ''' <summary>
    ''' InitializeComponent must run before any control is used; Load and Shown only follow after
    ''' this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    '-----------------------------------------------
    '//画面定義XMLファイルより値を取得し、構造体に格納
    '-----------------------------------------------
    Private Sub subXml_画面定義_Read()

        ' If the file exists, it is deserialized and parsed inside one Try, so malformed XML and a
        ' record with too few fields or a non-numeric field both end in message 90 and the form
        ' closing. If it does not exist, the defaults are written and parsed outside that Try.
        mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
        If File.Exists(mstrXml画面定義_File) Then
            Dim sr As New StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()
                'メニューバー・ファンクションキーの文字列を配列に格納
                subXml_to_項目Data()
            Catch ex As System.Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                ' StreamReader allows a second Close, so the reader is closed here even when
                ' parsing, rather than reading, failed.
                sr.Close()
                ' Exit Sub leaves only this method; Load continues with the system master and the
                ' work tables after it returns.
                Call Me.Close()
                Exit Sub
            End Try
        Else
            ' Writes the built-in defaults to the file and leaves them in mXml画面定義, so the next
            ' start reads the file instead.
            Call subXML_NoFile()
            subXml_to_項目Data()
        End If

    End Sub

    '-----------------------------------------------
    '//画面定義XMLファイル削除時のファイル作成
    '-----------------------------------------------
    Private Sub subXML_NoFile()

        ' Column-name row for item records: 0 marker, 1 Name, 2 Flag, 3 Key, 4 PosX, 5 PosY, 6
        ' Inde, 7 Tabs, 8 Home, 9 Order, 10 Note, 11 NoteContents, 12 ToTxtFlag, 13 InitFrom, 14
        ' InitTo, 15 NnsMaxByte, 16 CopyFlag, 17 Memo1 and 18 Meno2. sub各項目定義変換処理 reads positions
        ' 1 to 18 of each item record below with these meanings.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Title record: Memo1 at position 17 holds the screen title that Shown turns into
        ' gHeaderTitle.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,品番カラーサイズ別在庫問合せ                               ,                  ,"
        ' Worked store record: Flag "0001" gives 1, so ToTxtFlag "000000001" is kept as 1. InitTo
        ' "0000000099999" becomes 99999 through CLng, and NnsMaxByte "0000000005" becomes 5. Zero
        ' padding only fixes the width, and CInt and CLng drop it.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,002,0220,0174,0000,0000,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        ' Date record with Flag 1, which makes sub集計明細_共通項目作成 fill gPara基本(1) from the reference
        ' date. ToTxtFlag 0 means a single value, not a range.
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,003,0220,0174,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000010,00000000,基準日付を設定してください。                               ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0204,0003,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        ' 分類 record with Flag 1 and ToTxtFlag 1. sub集計明細_共通項目作成 then filters 分類 from the From box
        ' to the To box, and treats 0 to 9999 as no filter.
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0001,005,0220,0204,0004,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0001,006,0220,0254,0005,0001,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0001,007,0220,0304,0006,0001,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0001,008,0220,0354,0007,0001,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,009,0220,0210,0000,0000,0101,00000,0000,商品                  ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,010,0220,0210,0000,0000,0022,00000,0000,得意先                ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:     ,0000,011,0220,0300,0000,0000,0014,00000,0000,担当者                ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:     ,0000,012,0220,0410,0000,0000,0023,00000,0000,クラス                ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,委託 :         ,0000,013,0220,0350,0000,0000,0999,00000,0000,委託                  ,000000001,0000000000000,0000099999999,0000000008,00000000,委託区分を設定してください。　０ｏｒ１                     ,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,014,0220,0380,0000,0000,0999,00000,0000,レポート              ,000000001,0000000000000,0000000009999,0000000004,00000000,レポート番号を設定してください。　０－９９９９             ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,015,0220,0410,0000,0000,0999,00000,0001,レジ番号              ,000000001,0000000000000,0000000000001,0000000001,00000001,レジ番号を設定してください。　０－９９９９                 ,                  ,"

        ' 品番 is the one item whose InitFrom and InitTo stay strings, because sub各項目定義変換処理 skips
        ' CLng for C_品番. Here From is blank and To is fifteen 'z'; sub集計明細_共通項目作成 treats a blank
        ' From with a To at or above that text as no product filter.
        mXml画面定義.Xml品番 = "Dummy,品番*:         ,0001,016,0220,0404,0008,0001,0030,00000,0000,品番番号              ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。                                   ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*:     ,0000,017,0220,0220,0000,0000,1391,00000,0000,カラー                ,000000001,0000000000000,0000000009999,0000000003,00000001,カラー番号を設定してください。                             ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*:     ,0000,018,0220,0270,0000,0000,1392,00000,0000,サイズ                ,000000001,0000000000000,0000000009999,0000000003,00000001,サイズ番号を設定してください。                             ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*:     ,0000,019,0220,0320,0000,0000,1393,00000,0000,シーズン              ,000000001,0000000000000,0000000009999,0000000001,00000001,シーズン番号を設定してください。                           ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,年月日*:     ,0000,020,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,年月日２*: ,0000,021,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,022,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,023,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,024,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        mXml画面定義.Xml店舗１ = "Dummy,店舗１*:     ,0000,027,0220,0210,0000,0000,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"

        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,028,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"

        ' Check-box record layout: 0 marker, 1 Flag, 2 group label, 3 to 6 X, Y, width and height,
        ' then eight groups of show flag, X, Y and label starting at positions 7, 11, 15 and so on
        ' up to 35. For example, "1,152,024,個別店舗" gives a shown entry at 152, 24 labelled 個別店舗.
        ' Positions up to 38 are read, so a record needs at least 39 fields.
        mXml画面定義.Xmlチェック1 = "Use  ,1,プリント店舗,220,480,590,062    ,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7    ,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,ChkBox2     ,220,520,590,062    ,0,152,024,box1    ,0,388,024,box2    ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7    ,0,588,014,box8,"
        ' Radio records use the same layout as check-box records; the default group 1 offers 出力しない
        ' and 出力する for zero stock.
        mXml画面定義.Xmlラジオ1 = "  Use  ,1,在庫ゼロは  ,830,417,170,125    ,1,020,040,出力しない,1,020,080,出力する,0,040,110,btn3  ,0,040,150,btn4    ,0,040,190,btn5    ,0,060,240,btn6    ,0,588,014,btn7    ,0,588,014,btn8,"
        mXml画面定義.Xmlラジオ2 = "  Dummy,0,Radio2      ,010,100,200,300    ,0,040,040,btn1    ,0,040,080,btn2    ,0,040,120,btn3    ,0,040,160,btn4    ,0,040,200,btn5    ,0,040,240,btn6    ,0,588,014,btn7    ,0,588,014,btn8,"
        mXml画面定義.Xmlラジオ3 = "  Dummy,0,Radio3      ,820,360,180,250    ,0,040,030,btn1    ,0,040,055,btn2    ,0,040,080,btn3    ,0,040,105,btn4    ,0,040,130,btn5    ,0,040,155,btn6    ,0,040,180,btn7    ,0,040,205,btn8,"
        ' Report-header records hold a marker and then up to 30 titles, read from positions 1 to
        ' 30, so each record needs at least 31 fields; the run of trailing commas supplies the
        ' empty ones.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,品番,商品名,色,上代,合計枚数,合計枚数,合計金額（上代）,合計金額（下代）,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        ' Header record B is the one fncCSV_Write_Title uses: titles 1 to 6 come before the six
        ' size columns and titles 7 to 9 after them.
        mXml画面定義.Xml帳票ヘッダーB = "CSV  ,店舗,店舗名称,品番,商品名,色,上代,合計枚数,合計金額(上代),合計金額(下代),,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlプリンター = ""

        ' Overwrites any existing file (append False) with the same encoding that is used for
        ' reading.
        Dim sw As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sw, mXml画面定義)
        sw.Close()

    End Sub

    '-----------------------------------------------
    '//構造体に格納された値を項目データ構造体に格納
    '-----------------------------------------------
    Private Sub subXml_to_項目Data()

        Dim strData() As String

        gudt項目Data(0).mintHome = 14
        'タイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        ' Each record is split on commas, and position 0, the marker, is never read. The constant
        ' passed in selects the slot in gudt項目Data, so what matters is which XmlData field holds a
        ' record, not its place in the file.
        Call sub各項目定義変換処理(strData, 0)

        'コード変更
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, C_店舗)
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, C_年月)
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, C_日付)
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, C_大分)
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, C_分類)
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, C_部門)
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, C_仕入先)
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, C_メーカー)
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, C_商品)
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, C_得意先)
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, C_担当者)
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, C_クラス)
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, C_委託)
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, C_レポート)
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, C_レジ)
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, C_品番)
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, C_カラー)
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, C_サイズ)
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, C_季節)
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, C_年月日)
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, C_年月日２)
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, C_年月日３)
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, C_年月日４)
        strData = Split(mXml画面定義.Xml年月日５, ",")
        Call sub各項目定義変換処理(strData, C_年月日５)

        strData = Split(mXml画面定義.Xml店舗１, ",")
        Call sub各項目定義変換処理(strData, C_店舗１)

        strData = Split(mXml画面定義.Xmlテンダー, ",")
        Call sub各項目定義変換処理(strData, C_テンダー)

        ' Check-box and radio records go into separate arrays through their own converters, each
        ' of which reads positions 1 to 38.
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック1)
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック2)

        'ラジオ
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ1)
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ2)
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ3)

        ' Headers A to D fill slots C_ヘッダー1 to C_ヘッダー4; this form uses C_ヘッダー2 for its CSV title
        ' row.
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)

        'Command用
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Splitting the command line: "A,B" sets gudtCommandData(1) to "A" and (2) to "B". An
        ' empty command line still gives one empty element, so slot 1 is set to an empty string.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub


    ''' <summary>
    ''' Copies up to five command-line values, with position n going to slot n + 1. Slot 0 is never
    ''' written, and values after the fifth are dropped.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        '-----------------------------------------------
        ' ｺﾏﾝﾄﾞﾗｲﾝからの入力データを格納
        '-----------------------------------------------
        Dim intI As Integer = 0
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next
    End Sub

    '-----------------------------------------------
    '//構造体に格納された値を項目データ構造体に格納
    '-----------------------------------------------
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Copies titles 1 to 30 as they are, spaces included; fncCSV_Write_Title trims them when
        ' it writes.
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 = strData(1)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 = strData(2)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 = strData(3)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 = strData(4)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm5 = strData(5)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm6 = strData(6)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7 = strData(7)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8 = strData(8)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm9 = strData(9)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm10 = strData(10)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm11 = strData(11)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm12 = strData(12)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm13 = strData(13)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm14 = strData(14)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm15 = strData(15)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm16 = strData(16)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm17 = strData(17)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm18 = strData(18)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm19 = strData(19)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm20 = strData(20)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm21 = strData(21)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm22 = strData(22)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm23 = strData(23)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm24 = strData(24)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm25 = strData(25)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm26 = strData(26)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm27 = strData(27)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm28 = strData(28)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm29 = strData(29)                   'Headerタイトル
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm30 = strData(30)                   'Headerタイトル

    End Sub


    '-----------------------------------------------
    '//構造体に格納された値を項目データ構造体に格納
    '-----------------------------------------------
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)


        ' Converts one check-box record, using CInt for coordinates and sizes and CBool for the
        ' show flags, so "1" gives True and "0" False. Non-numeric text throws
        ' InvalidCastException and a short record throws IndexOutOfRangeException.
        ' subXml_画面定義_Read catches both only when the file already existed.
        gudtチェックボックス項目Data(intI).mintFlag = CInt(strData(1))             '表示の有無
        gudtチェックボックス項目Data(intI).mstrGbxNm = strData(2)             'ラベル表示項目名
        gudtチェックボックス項目Data(intI).mintLocationX = CInt(strData(3))             '座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintLocationY = CInt(strData(4))             '座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mintSizeWidth = CInt(strData(5))             'サイズ　幅　Ｘ
        gudtチェックボックス項目Data(intI).mintSizeHeight = CInt(strData(6))             'サイズ　高さ　Ｙ
        gudtチェックボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))             'チェック項目１表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))             'チェック項目１座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))             'チェック項目１座標位置　Ｙ
        ' Only the labels are trimmed, so "box3    " becomes "box3".
        gudtチェックボックス項目Data(intI).mstrchkNm1 = strData(10).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))             'チェック項目２表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))             'チェック項目２座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))             'チェック項目２座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm2 = strData(14).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))             'チェック項目３表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))             'チェック項目３座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))             'チェック項目３座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm3 = strData(18).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))             'チェック項目４表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))             'チェック項目４座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))             'チェック項目４座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm4 = strData(22).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))             'チェック項目５表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))             'チェック項目５座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))             'チェック項目５座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm5 = strData(26).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))             'チェック項目６表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))             'チェック項目６座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))             'チェック項目６座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm6 = strData(30).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))             'チェック項目７表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))             'チェック項目７座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))             'チェック項目７座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm7 = strData(34).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))             'チェック項目８表示の有無
        gudtチェックボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))             'チェック項目８座標位置　Ｘ
        gudtチェックボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))             'チェック項目８座標位置　Ｙ
        gudtチェックボックス項目Data(intI).mstrchkNm8 = strData(38).Trim

    End Sub

    '-----------------------------------------------
    '//構造体に格納された値を項目データ構造体に格納
    '-----------------------------------------------
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Same conversion as the check-box version, but into gudtラジオボックス項目Data.
        gudtラジオボックス項目Data(intI).mintFlag = CInt(strData(1))             '表示の有無
        gudtラジオボックス項目Data(intI).mstrGbxNm = strData(2)             'ラベル表示項目名
        gudtラジオボックス項目Data(intI).mintLocationX = CInt(strData(3))             '座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintLocationY = CInt(strData(4))             '座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mintSizeWidth = CInt(strData(5))             'サイズ　幅　Ｘ
        gudtラジオボックス項目Data(intI).mintSizeHeight = CInt(strData(6))             'サイズ　高さ　Ｙ
        gudtラジオボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))             'チェック項目１表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm1 = strData(10).Trim          'ラジオチェックNo1　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))             'チェック項目２表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm2 = strData(14).Trim          'ラジオチェックNo2　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))             'チェック項目３表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm3 = strData(18).Trim          'ラジオチェックNo3　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))             'チェック項目４表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm4 = strData(22).Trim          'ラジオチェックNo4　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))             'チェック項目５表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm5 = strData(26).Trim          'ラジオチェックNo5　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))             'チェック項目６表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm6 = strData(30).Trim          'ラジオチェックNo6　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))             'チェック項目７表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm7 = strData(34).Trim          'ラジオチェックNo7　項目名
        gudtラジオボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))             'チェック項目８表示の有無
        gudtラジオボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))             'ラジオチェック　座標位置　Ｘ
        gudtラジオボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))             'ラジオチェック　座標位置　Ｙ
        gudtラジオボックス項目Data(intI).mstrchkNm8 = strData(38).Trim          'ラジオチェックNo8　項目名

    End Sub

    '-----------------------------------------------
    '//XMLデータから項目の構造体へ転送
    '-----------------------------------------------
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Name, NoteContents, Memo1 and Memo2 keep their padding; the numeric fields lose theirs
        ' through CInt.
        gudt項目Data(intI).mstrName = strData(1)             '項目名
        gudt項目Data(intI).mintFlag = CInt(strData(2))             'フラグ
        gudt項目Data(intI).mintKey = CInt(strData(3))             'キー
        gudt項目Data(intI).mintPosX = CInt(strData(4))             'Ｘ座標
        gudt項目Data(intI).mintPosY = CInt(strData(5))             'Ｙ座標
        gudt項目Data(intI).mintIndex = CInt(strData(6))             'タブオーダー
        gudt項目Data(intI).mintTabStop = CInt(strData(7))             'フォーカス制御
        gudt項目Data(intI).mintHome = CInt(strData(8))             '初期フォーカス指定
        gudt項目Data(intI).mintOrder = CInt(strData(9))             '順序
        gudt項目Data(intI).mintNoteFlag = CInt(strData(10))             '注意キーワード有無
        gudt項目Data(intI).mstrNoteContents = strData(11)             '注意内容
        ' ToTxtFlag counts only for Flag 1 items. Any other flag forces it to 0, including the 10
        ' and 11 that sub集計明細_共通項目作成 treats as list selection.
        If gudt項目Data(intI).mintFlag = 1 Then                  'txtマスター入力項目の連結指定
            gudt項目Data(intI).mintToTxtFlag = CInt(strData(12))             'txtマスター入力項目の連結
        Else
            gudt項目Data(intI).mintToTxtFlag = 0                  'txtマスター入力項目の連結
        End If

        ' For C_品番 the initial values stay text, with To trimmed. Every other item goes through
        ' CLng, so a letter at position 13 or 14 of those records throws.
        If intI = C_品番 Then
            gudt項目Data(intI).mstrInitFrom = strData(13)             '初期値From
            gudt項目Data(intI).mstrInitTo = strData(14).Trim          '初期値To
        Else
            gudt項目Data(intI).mlngInitFrom = CLng(strData(13))             '初期値From
            gudt項目Data(intI).mlngInitTo = CLng(strData(14))             '初期値To
        End If

        gudt項目Data(intI).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intI).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intI).mstrMemo1 = strData(17)
        gudt項目Data(intI).mstrMemo2 = strData(18)


    End Sub
#End Region

#Region " イベント制御 "

    '*******************************************************************************************
    '*　機能：ＣＳＶ出力処理
    '*　引数：なし
    '*　戻値：なし
    '*******************************************************************************************
    Private Sub subＣＳＶ書出処理()
        ' Message 26 is shown first, and then the file dialog of gobjCommDB is prepared and run. A
        ' mintCSV_Write_Status of 0 continues with the head and the items, 1 and 2 show messages
        ' 21 and 22, and any other value shows message 20.
        Dim CDB_Status As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＣＳＶ書出し" '//ファイルタイトル
        ' gintIniCSV_WRITE_Last = 1 starts the dialog in the last used folder, and any other value
        ' starts it in the configured one.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast '//書出し場所
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH '//書出し場所
        End If
        ' The default name is the title without spaces, an underscore, gstrPGMID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".csv" '//デフォールト名
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"  '//拡張子
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"  '//拡張子
        gobjCommDB.pfcCSV_Write_Main()

        CDB_Status = gobjCommDB.mintCSV_Write_Status
        If CDB_Status = 0 Then

            If fncCSV_Write_Head() = True Then                           '//ヘッダーの書込み

                If fncCSV_Write_Item() = True Then                       '//明細項目の書込み
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    ' Remembered only after both the head and the items succeed; FormClosed later
                    ' writes it into XmlCSV_WRITE_PATHLast.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path  '//書出し場所
                End If

            End If
        ElseIf CDB_Status = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf CDB_Status = 2 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else           '//失敗
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    ''' <summary>
    ''' Writes the first line, which is the title plus gstrPGMID in parentheses and a CRLF. It
    ''' passes False as the second argument of pfcCSV_Write_Item, where every later call passes
    ''' True, and then adds the column-title row. It returns False when either write fails, with
    ''' message 20 when the first one fails.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strbuf As String = ""

        strbuf = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "(" + gstrPGMID + ")" + vbCrLf

        '//書き込み開始宣言
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strbuf) = True Then
            '//ヘッダータイトル書き込み
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the 15-column title row from header record B around the six size titles in gSizeData.
    ''' Unassigned sizes have empty titles, so the column count stays at 15 and matches every item
    ''' row.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strbuf As String = ""
        Dim i As Integer = C_ヘッダー2

        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm1.Trim + ","        '店舗
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm2.Trim + ","        '店舗名称
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm3.Trim + ","        '品番
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm4.Trim + ","        '商品名
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm5.Trim + ","        '色名称
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm6.Trim + ","        '上代
        strbuf = strbuf + gSizeData(1).strTITLE + ","  'サイズ１
        strbuf = strbuf + gSizeData(2).strTITLE + ","  'サイズ2
        strbuf = strbuf + gSizeData(3).strTITLE + ","  'サイズ3
        strbuf = strbuf + gSizeData(4).strTITLE + ","  'サイズ4
        strbuf = strbuf + gSizeData(5).strTITLE + ","  'サイズ5
        strbuf = strbuf + gSizeData(6).strTITLE + ","  'サイズ6
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm7.Trim + ","        '合計枚数
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm8.Trim + ","        '合計金額（上代）
        strbuf = strbuf + gudt帳票ヘッダー項目Data(i).mstrHeaderNm9.Trim            '合計金額（下代）

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strbuf) = True Then
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes one CSV line per gdtbMain row, in the order subプリント実行処理 left it sorted. The result is
    ''' True from the start, and only a failed write turns it False and stops the loop.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim strbuf As String
        Dim i As Integer
        Dim rowCnt_now As Integer
        Dim DataRowHinban As DataRow
        Dim blnCSV As Boolean

        rowCnt_now = 0

        '//プログレスバー処理
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        ' Progress runs from 0 to the row count, one step per row, whether or not the row is
        ' written.
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = rowCnt_now
        fncCSV_Write_Item = True

        For Each DataRow_Main As DataRow In gdtbMain.Rows

            rowCnt_now = rowCnt_now + 1

            'プログレスバー↑
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = rowCnt_now
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            '出力時にゼロ除外チェック処理
            If gblnZeroOutput = False Then
                ' With zero stock excluded, a row is written only if gdtbHinban has a nonzero KOSU
                ' for its store and product. For example, product P in store 1 with red at 0 and
                ' blue at 3 has a total of 3, so both the red and the blue rows are written. If
                ' all colours net to 0, such as +5 and -5, none of them is written.
                blnCSV = False
                '他の品番に数量があった場合は出力するために
                ' gdtbMainの品番行が出力されているかチェック
                For i = 0 To gdtbHinban.Rows.Count - 1
                    DataRowHinban = gdtbHinban.Rows(i)
                    ' Linear scan over gdtbHinban; the first match with a nonzero KOSU ends it.
                    If CType(DataRow_Main.Item("TENPO"), Integer) = CType(DataRowHinban.Item("TENPO"), Integer) And _
                       CType(DataRow_Main.Item("HINBAN"), String) = CType(DataRowHinban.Item("HINBAN"), String) And _
                       CType(DataRowHinban.Item("KOSU"), Decimal) <> 0 Then
                        blnCSV = True
                        Exit For
                    End If
                Next
                If blnCSV = False Then Continue For
            End If

            strbuf = ""

            ' Store 99999 is the total row added by subRowData_Syori: its code column stays empty
            ' and its name column says 店舗合計.
            If CType(DataRow_Main.Item("TENPO"), Integer) = 99999 Then
                strbuf = strbuf + ("," + "店舗合計")
            Else
                strbuf = strbuf + (DataRow_Main.Item("TENPO").ToString + "," + DataRow_Main.Item("TENPO_NM").ToString)
            End If

            '//明細のデータをカンマ区切りで一行ずつ書き込み
            strbuf = strbuf + ("," + DataRow_Main.Item("HINBAN").ToString + "," + DataRow_Main.Item("HINBAN_NM").ToString)
            strbuf = strbuf + ("," + DataRow_Main.Item("COLOR_NM").ToString)

            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("UKIN").ToString)

            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_1_KOSU").ToString)
            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_2_KOSU").ToString)
            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_3_KOSU").ToString)
            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_4_KOSU").ToString)
            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_5_KOSU").ToString)
            strbuf = strbuf + ("," + _
                                DataRow_Main.Item("SIZE_6_KOSU").ToString)

            ' Totals are summed here from the six size columns, so quantities 2, 0, 1, 0, 0 and 3
            ' give 6. Quantities of sizes that Fncサイズ索引 mapped to 0 never reached the row.
            strbuf = strbuf + "," + _
                        CType(CType(DataRow_Main.Item("SIZE_1_KOSU"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_2_KOSU"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_3_KOSU"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_4_KOSU"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_5_KOSU"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_6_KOSU"), Decimal), String)
            strbuf = strbuf + "," + _
                        CType(CType(DataRow_Main.Item("SIZE_1_UKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_2_UKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_3_UKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_4_UKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_5_UKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_6_UKEI"), Decimal), String)
            strbuf = strbuf + "," + _
                        CType(CType(DataRow_Main.Item("SIZE_1_DKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_2_DKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_3_DKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_4_DKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_5_DKEI"), Decimal) + _
                              CType(DataRow_Main.Item("SIZE_6_DKEI"), Decimal), String)

            '//書き込みデータ設定
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strbuf) = True Then
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                Return False
            End If

        Next

    End Function

    ''' <summary>
    ''' Defines the columns of gdtbMain and gdtbHinban, and Load calls it once. Clear removes rows
    ''' only, so the columns must be added only once per table. gdtbMain is keyed by store, product
    ''' and colour, where colour means COLOR in code mode and COLOR_NM in name mode. Each of the six
    ''' sizes gets a FLAG, a quantity, a 上代 total and a 下代 total.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        ' Holds the three key columns, indexes 0 to 2.
        Dim PrimaryKey(2) As DataColumn

        gdtbMain.Clear()
        gdtbHinban.Clear()

        PrimaryKey(0) = gdtbMain.Columns.Add("TENPO", System.Type.GetType("System.Int32"))
        PrimaryKey(1) = gdtbMain.Columns.Add("HINBAN", System.Type.GetType("System.String"))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("HINBAN").DefaultValue = ""
        gdtbMain.Columns.Add("TENPO_NM", System.Type.GetType("System.String"))
        gdtbMain.Columns.Add("HINBAN_NM", System.Type.GetType("System.String"))
        gdtbMain.Columns("TENPO_NM").DefaultValue = ""
        gdtbMain.Columns("HINBAN_NM").DefaultValue = ""

        ' In code mode, two colours with the same name stay separate rows. In name mode, rows
        ' whose colour names match merge into one.
        If gintColor_Select = 0 Then
            PrimaryKey(2) = gdtbMain.Columns.Add("COLOR", System.Type.GetType("System.Int32"))
            gdtbMain.Columns.Add("COLOR_NM", System.Type.GetType("System.String"))
        Else
            PrimaryKey(2) = gdtbMain.Columns.Add("COLOR_NM", System.Type.GetType("System.String"))
            gdtbMain.Columns.Add("COLOR", System.Type.GetType("System.Int32"))
        End If
        gdtbMain.Columns("COLOR").DefaultValue = 0
        gdtbMain.Columns("COLOR_NM").DefaultValue = ""

        ' Set after all three key columns exist; Rows.Find in subRowData_Syori expects its key
        ' values in this same order.
        gdtbMain.PrimaryKey = PrimaryKey

        gdtbMain.Columns.Add("UKIN", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("UKIN").DefaultValue = 0

        ' Defaults of 0 let subMain_Update add to a new row without a DBNull check.
        gdtbMain.Columns.Add("SIZE_1_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_1_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_1_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_1_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_1_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_1_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_1_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_1_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("SIZE_2_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_2_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_2_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_2_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_2_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_2_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_2_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_2_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("SIZE_3_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_3_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_3_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_3_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_3_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_3_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_3_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_3_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("SIZE_4_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_4_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_4_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_4_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_4_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_4_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_4_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_4_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("SIZE_5_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_5_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_5_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_5_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_5_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_5_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_5_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_5_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("SIZE_6_FLAG", System.Type.GetType("System.Int32"))
        gdtbMain.Columns.Add("SIZE_6_KOSU", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_6_UKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns.Add("SIZE_6_DKEI", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("SIZE_6_FLAG").DefaultValue = 0
        gdtbMain.Columns("SIZE_6_KOSU").DefaultValue = 0
        gdtbMain.Columns("SIZE_6_UKEI").DefaultValue = 0
        gdtbMain.Columns("SIZE_6_DKEI").DefaultValue = 0


        ' gdtbHinban holds one KOSU total per store and product, across all colours and sizes, for
        ' the zero-stock check in fncCSV_Write_Item.
        Dim PrimaryKeyHinban(1) As DataColumn
        PrimaryKeyHinban(0) = gdtbHinban.Columns.Add("TENPO", System.Type.GetType("System.Int32"))
        PrimaryKeyHinban(1) = gdtbHinban.Columns.Add("HINBAN", System.Type.GetType("System.String"))
        gdtbHinban.Columns("TENPO").DefaultValue = 0
        gdtbHinban.Columns("HINBAN").DefaultValue = ""
        gdtbHinban.PrimaryKey = PrimaryKeyHinban

        gdtbHinban.Columns.Add("KOSU", System.Type.GetType("System.Decimal"))
        gdtbHinban.Columns("KOSU").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Merges every row of gFrm集計明細.gudtOutTable_1 as a type 2 row, after the master rows from
    ''' Fncテーブル初期設定 are already in gdtbMain.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori()

        Dim intCNT As Integer
        Dim imax As Integer

        With gFrm集計明細

            imax = .gudtOutTable_1.Rows.Count

            For intCNT = 0 To imax - 1

                Call subRowData_Syori(.gudtOutTable_1.Rows(intCNT), 2)

            Next intCNT

        End With

    End Sub

    ''' <summary>
    ''' Merges one source row into gdtbMain. Type 1 rows come from Fncテーブル初期設定 and carry TENPO,
    ''' HINBAN, the names, SIZENO, SIZE_NM and UKIN. Type 2 rows come from the summary form and
    ''' carry GTENPO, GHINBAN, GCOLOR or GCOLORNM, GSIZE or GSIZENM and the TOT1 totals. A blank
    ''' product ends the call. The row is then added to its own store when gblnItemTenpo is set, and
    ''' to store 99999 when gblnAllTenpo is set.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal dROW As DataRow, ByVal intType As Integer)
        Dim dhinbanKEY() As Object = New Object(1) {}
        Dim DataRowFind As DataRow
        Dim DataRowFindHinban As DataRow
        Dim strUnknown As String = ""

        ' Message 87 supplies the text used for missing names; it stays empty when the message
        ' cannot be read.
        With gobjCommDB
            If .FncGET_MSG(87, 87) = True Then
                strUnknown = .mstrMsg_1
            End If
        End With

        ' A new ZaikoData is made for each row, so nothing carries over from the previous row,
        ' such as a colour code when COLOR is null.
        gItemData = New ZaikoData           ''レイアウト初期化


        If intType = 1 Then                     '受注データの処理
            gItemData.intTENPO = dROW.Item("TENPO")        '' 店舗合計 店舗をCL
            If Not IsDBNull(dROW.Item("TENPO_NM")) Then      ''   DBNULLCheck
                gItemData.strTENPO_NM = dROW.Item("TENPO_NM")               ''   DBNULLcheck
            Else
                gItemData.strTENPO_NM = strUnknown                ''   DBNULLの場合、不明とする
            End If

            If Not IsDBNull(dROW.Item("HINBAN")) Then      ''   DBNULLCheck
                gItemData.strHINBAN = dROW.Item("HINBAN")               ''   DBNULLcheck
            Else
                gItemData.strHINBAN = ""                ''   DBNULLの場合、不明とする
            End If
            ' Rows whose product is null or all spaces are dropped before any table is touched.
            If Trim(gItemData.strHINBAN) = "" Then
                Exit Sub
            End If

            If Not IsDBNull(dROW.Item("HINBAN_NM")) Then      ''   DBNULLCheck
                gItemData.strHINBAN_NM = dROW.Item("HINBAN_NM")               ''   DBNULLcheck
            Else
                gItemData.strHINBAN_NM = strUnknown                ''   DBNULLの場合、不明とする
            End If

            If Not IsDBNull(dROW.Item("COLOR")) Then      ''   DBNULLCheck
                gItemData.intCOLOR = dROW.Item("COLOR")               ''   DBNULLcheck
            End If

            If Not IsDBNull(dROW.Item("COLOR_NM")) Then      ''   DBNULLCheck
                gItemData.strCOLOR_NM = dROW.Item("COLOR_NM")               ''   DBNULLcheck
            Else
                gItemData.strCOLOR_NM = strUnknown                ''   DBNULLの場合、不明とする
            End If

        Else

            ' Type 2 rows bring no names; subMain_Insert looks them up when it creates a row.
            gItemData.intTENPO = dROW.Item("GTENPO")        '' 店舗合計 店舗をCL
            gItemData.strTENPO_NM = ""

            If Not IsDBNull(dROW.Item("GHINBAN")) Then      ''   DBNULLCheck
                gItemData.strHINBAN = dROW.Item("GHINBAN")               ''   DBNULLcheck
            Else
                gItemData.strHINBAN = ""                ''   DBNULLの場合、不明とする
            End If
            If Trim(gItemData.strHINBAN) = "" Then
                Exit Sub
            End If

            gItemData.strHINBAN_NM = ""

            ' Only the colour column that matches the key mode is read, and the other one stays at
            ' its default.
            If gintColor_Select = 0 Then
                If Not IsDBNull(dROW.Item("GCOLOR")) Then      ''   DBNULLCheck
                    gItemData.intCOLOR = dROW.Item("GCOLOR")               ''   DBNULLcheck
                End If
                gItemData.strCOLOR_NM = ""
            Else
                If Not IsDBNull(dROW.Item("GCOLORNM")) Then      ''   DBNULLCheck
                    gItemData.strCOLOR_NM = dROW.Item("GCOLORNM")               ''   DBNULLcheck
                Else
                    gItemData.strCOLOR_NM = strUnknown                ''   DBNULLの場合、不明とする
                End If
            End If
        End If

        If gblnItemTenpo = True Then
            ' Key values go in the order of gdtbMain.PrimaryKey: store, product, then COLOR or
            ' COLOR_NM depending on the mode.
            Dim key(2) As Object
            key(0) = gItemData.intTENPO
            key(1) = gItemData.strHINBAN
            If gintColor_Select = 0 Then
                key(2) = gItemData.intCOLOR
            Else
                key(2) = gItemData.strCOLOR_NM
            End If
            ' No match inserts a row and a match adds into it, so repeated combinations accumulate
            ' in one row.
            DataRowFind = gdtbMain.Rows.Find(key)
            If DataRowFind Is Nothing Then
                Call subMain_Insert(dROW, intType)
            Else
                Call subMain_Update(DataRowFind, dROW, intType)
            End If
            ' gdtbHinban is fed only by aggregated rows, and only when zero stock is excluded,
            ' which is the one case that reads it.
            If gblnZeroOutput = False And intType = 2 Then
                dhinbanKEY(0) = gItemData.intTENPO
                dhinbanKEY(1) = gItemData.strHINBAN
                DataRowFindHinban = gdtbHinban.Rows.Find(dhinbanKEY)
                If DataRowFindHinban Is Nothing Then
                    Call subHinban_Insert(dROW)
                Else
                    Call subHinban_Update(DataRowFindHinban, dROW)
                End If
            End If
        End If

        If gblnAllTenpo = True Then
            ' The per-store block above must run first, because this line overwrites intTENPO. For
            ' example, a row for store 3, product P, colour red updates (3, P, red) and then
            ' (99999, P, red). For type 1 rows, the total row keeps the name of the first store
            ' that created it, which the CSV does not print for 99999.
            gItemData.intTENPO = 99999

            Dim key(2) As Object
            key(0) = gItemData.intTENPO
            key(1) = gItemData.strHINBAN
            If gintColor_Select = 0 Then
                key(2) = gItemData.intCOLOR
            Else
                key(2) = gItemData.strCOLOR_NM
            End If
            DataRowFind = gdtbMain.Rows.Find(key)
            If DataRowFind Is Nothing Then
                Call subMain_Insert(dROW, intType)
            Else
                Call subMain_Update(DataRowFind, dROW, intType)
            End If
            If gblnZeroOutput = False And intType = 2 Then
                dhinbanKEY(0) = gItemData.intTENPO
                dhinbanKEY(1) = gItemData.strHINBAN
                DataRowFindHinban = gdtbHinban.Rows.Find(dhinbanKEY)
                If DataRowFindHinban Is Nothing Then
                    Call subHinban_Insert(dROW)
                Else
                    Call subHinban_Update(DataRowFindHinban, dROW)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' For a new gdtbHinban row, KOSU starts at its default 0 and gets this row's TOT1_KOSU; the
    ''' row is added to the table only after that.
    ''' </summary>
    Private Sub subHinban_Insert(ByVal drow As DataRow)

        Dim datarow_new As DataRow
        datarow_new = gdtbHinban.NewRow

        datarow_new.Item("TENPO") = gItemData.intTENPO
        datarow_new.Item("HINBAN") = gItemData.strHINBAN
        Call subHinban_Update(datarow_new, drow)

        gdtbHinban.Rows.Add(datarow_new)
    End Sub

    Private Sub subHinban_Update(ByVal rowFind As DataRow, ByVal drow As DataRow)

        ' CDec throws on a DBNull TOT1_KOSU.
        rowFind.Item("KOSU") = CDec(rowFind.Item("KOSU")) + CDec(drow.Item("TOT1_KOSU"))
    End Sub

    ''' <summary>
    ''' Creates a gdtbMain row from gItemData, fills it through subMain_Update and only then adds
    ''' it, so the key columns are set before Rows.Add checks them. For type 2 rows, the store,
    ''' product and (in code mode) colour names come from the lookup functions, because those rows
    ''' bring none. For store 99999 the store name comes from gFnc店舗名称取得(99999).
    ''' </summary>
    Private Sub subMain_Insert(ByVal drow As DataRow, ByVal intType As Integer)

        Dim datarow_new As DataRow
        datarow_new = gdtbMain.NewRow

        datarow_new.Item("TENPO") = gItemData.intTENPO
        datarow_new.Item("TENPO_NM") = gItemData.strTENPO_NM
        datarow_new.Item("HINBAN") = gItemData.strHINBAN
        datarow_new.Item("HINBAN_NM") = gItemData.strHINBAN_NM
        datarow_new.Item("COLOR") = gItemData.intCOLOR
        datarow_new.Item("COLOR_NM") = gItemData.strCOLOR_NM

        If intType = 2 Then
            datarow_new.Item("TENPO_NM") = gFnc店舗名称取得(gItemData.intTENPO)
            datarow_new.Item("HINBAN_NM") = gFnc品番名称取得(gItemData.strHINBAN)
            If gintColor_Select = 0 Then
                datarow_new.Item("COLOR_NM") = gFncカラー名称取得(gItemData.intCOLOR)
            End If
        End If
        Call subMain_Update(datarow_new, drow, intType)

        gdtbMain.Rows.Add(datarow_new)
    End Sub

    ''' <summary>
    ''' Type 1 rows only mark the size's FLAG and raise UKIN to the highest price seen: 1000 then
    ''' 1200 leaves 1200, and a later 900 leaves it at 1200. Their quantities stay 0, which is how
    ''' combinations without stock still get a row. Type 2 rows add quantity, 上代 total and 下代 total
    ''' to the size's columns and leave UKIN alone. Index 0 returns before anything is changed, UKIN
    ''' included.
    ''' </summary>
    Private Sub subMain_Update(ByVal rowFind As DataRow, ByVal dRow As DataRow, ByVal intType As Integer)
        Dim intSIZE As Integer = 0
        Dim strSIZE As String = ""
        Dim intIdx As Integer = 0

        If intType = 1 Then

            ' Type 1 rows bring both SIZENO and SIZE_NM, but Fncサイズ索引 uses only the one that
            ' gintSize_Select picks; in name mode the SQL returns 0 for SIZENO.
            If Not IsDBNull(dRow.Item("SIZENO")) Then      ''   DBNULLCheck
                intSIZE = dRow.Item("SIZENO")               ''   DBNULLcheck
            End If
            If Not IsDBNull(dRow.Item("SIZE_NM")) Then      '
                strSIZE = dRow.Item("SIZE_NM")               ''   DBNULLcheck
            End If

            intIdx = Fncサイズ索引(intSIZE, strSIZE)
            Select Case intIdx
                Case 0
                    Exit Sub
                Case 1
                    rowFind.Item("SIZE_1_FLAG") = 1
                Case 2
                    rowFind.Item("SIZE_2_FLAG") = 1
                Case 3
                    rowFind.Item("SIZE_3_FLAG") = 1
                Case 4
                    rowFind.Item("SIZE_4_FLAG") = 1
                Case 5
                    rowFind.Item("SIZE_5_FLAG") = 1
                Case 6
                    rowFind.Item("SIZE_6_FLAG") = 1
            End Select

            If CDec(dRow.Item("UKIN")) > CDec(rowFind.Item("UKIN")) Then
                rowFind.Item("UKIN") = dRow.Item("UKIN")
            End If

        Else

            ' Type 2 rows carry one size column per mode: GSIZE for codes and GSIZENM for names.
            If gintSize_Select = 0 Then
                If Not IsDBNull(dRow.Item("GSIZE")) Then      ''   DBNULLCheck
                    intSIZE = dRow.Item("GSIZE")               ''   DBNULLcheck
                End If
            Else
                If Not IsDBNull(dRow.Item("GSIZENM")) Then      '
                    strSIZE = dRow.Item("GSIZENM")               ''   DBNULLcheck
                End If
            End If
            intIdx = Fncサイズ索引(intSIZE, strSIZE)
            Select Case intIdx
                Case 0
                    Exit Sub
                Case 1
                    rowFind.Item("SIZE_1_FLAG") = 1
                    rowFind.Item("SIZE_1_KOSU") = CDec(rowFind.Item("SIZE_1_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_1_UKEI") = CDec(rowFind.Item("SIZE_1_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_1_DKEI") = CDec(rowFind.Item("SIZE_1_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                Case 2
                    rowFind.Item("SIZE_2_FLAG") = 1
                    rowFind.Item("SIZE_2_KOSU") = CDec(rowFind.Item("SIZE_2_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_2_UKEI") = CDec(rowFind.Item("SIZE_2_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_2_DKEI") = CDec(rowFind.Item("SIZE_2_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                Case 3
                    rowFind.Item("SIZE_3_FLAG") = 1
                    rowFind.Item("SIZE_3_KOSU") = CDec(rowFind.Item("SIZE_3_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_3_UKEI") = CDec(rowFind.Item("SIZE_3_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_3_DKEI") = CDec(rowFind.Item("SIZE_3_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                Case 4
                    rowFind.Item("SIZE_4_FLAG") = 1
                    rowFind.Item("SIZE_4_KOSU") = CDec(rowFind.Item("SIZE_4_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_4_UKEI") = CDec(rowFind.Item("SIZE_4_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_4_DKEI") = CDec(rowFind.Item("SIZE_4_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                Case 5
                    rowFind.Item("SIZE_5_FLAG") = 1
                    rowFind.Item("SIZE_5_KOSU") = CDec(rowFind.Item("SIZE_5_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_5_UKEI") = CDec(rowFind.Item("SIZE_5_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_5_DKEI") = CDec(rowFind.Item("SIZE_5_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                Case 6
                    rowFind.Item("SIZE_6_FLAG") = 1
                    rowFind.Item("SIZE_6_KOSU") = CDec(rowFind.Item("SIZE_6_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("SIZE_6_UKEI") = CDec(rowFind.Item("SIZE_6_UKEI")) + CDec(dRow.Item("TOT1_UKEI_S"))
                    rowFind.Item("SIZE_6_DKEI") = CDec(rowFind.Item("SIZE_6_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Maps a size code or name to slot 1 to 6 of gSizeData. Only slots with blnUse are searched,
    ''' in slot order, and the first match wins. Code mode compares intSIZE; name mode compares the
    ''' trimmed, upper-cased input with the upper-case names stored by Fncサイズ割当項目取得. For example, if
    ''' slot 2 lists S and M and slot 3 lists M, " m " maps to 2. No match gives gIntSizeOther, and
    ''' a value of 0 there makes the caller drop the row.
    ''' </summary>
    Private Function Fncサイズ索引(ByVal intSIZE As Integer, ByVal strSIZE As String) As Integer
        Dim intI As Integer
        Dim intJ As Integer = 0
        Dim intK As Integer = 0

        Fncサイズ索引 = 0
        If gintSize_Select = 0 Then
            ' Slot 0 is never searched; Fncサイズ割当項目取得 fills only slots 1 to 6.
            For intI = 1 To gSizeData.Length - 1
                If gSizeData(intI).blnUse = True Then
                    For intJ = 0 To gSizeData(intI).intSIZE.Length - 1
                        If gSizeData(intI).intSIZE(intJ) = intSIZE Then
                            Fncサイズ索引 = intI
                            Exit For
                        End If
                    Next
                End If
                ' Exit For above leaves only the inner loop, so this check is what ends the outer
                ' one.
                If Fncサイズ索引 <> 0 Then
                    Exit For
                End If
            Next
        Else
            For intI = 1 To gSizeData.Length - 1
                If gSizeData(intI).blnUse = True Then
                    For intJ = 0 To gSizeData(intI).strSIZE.Length - 1
                        If gSizeData(intI).strSIZE(intJ) = Trim(strSIZE).ToUpper Then
                            Fncサイズ索引 = intI
                            Exit For
                        End If
                    Next
                End If
                If Fncサイズ索引 <> 0 Then
                    Exit For
                End If
            Next
        End If
        If Fncサイズ索引 = 0 Then
            Fncサイズ索引 = gIntSizeOther
        End If

    End Function

    ''' <summary>
    ''' Handler for the dialog's Out event, which carries the pressed key constant. The panel's
    ''' progress bar and message are cleared first. F5, F6, F7 and F8 each check the inputs, rebuild
    ''' gdtbMain through subプリント実行処理, and produce output only when mdecRec_Cnt is above 0.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ' A fresh print form for each key press, shown at most once and disposed when it closes.
        Dim Frm印刷 As mFrmRptPrint = New mFrmRptPrint
        Dim intRtn As Integer
        Dim Frm As FrmMT2491_設定

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            Select Case e
                ' Opens the settings form modally and redraws the key panel afterwards.
                Case C_F設定
                    '//フォームロード
                    Frm = New FrmMT2491_設定
                    Frm.ShowDialog()
                    Frm.Dispose()
                    Frm = Nothing

                    .CntFP.cntsubFP_Disp(1)

                ' The dialog's operator is copied back before closing, so FormClosed saves the one
                ' chosen in the dialog. Closing the dialog also lets ShowDialog in Shown return.
                Case C_F終了
                    '//終了ボタンイベント
                    glngIni担当者 = gFrmプリント範囲.glngIni担当者
                    gFrmプリント範囲.Close()
                    Me.Close()
                Case C_F印刷
                    '//実行ボタンイベント
                    If fnc実行条件チェック() = True Then

                        Call subプリント実行処理()
                        ' Nothing is shown when the run found no aggregated rows; if the run
                        ' succeeded, subプリント実行処理 has already shown message 15.
                        If mdecRec_Cnt <= 0 Then
                        Else
                            ' gintPrintType records which key was pressed, 1 for F5, 2 for F6 and
                            ' 3 for F7, and it is set before mFrmRptPrint is shown.
                            gintPrintType = 1
                            Frm印刷.ShowDialog()
                            Frm印刷.Dispose()
                            Frm印刷 = Nothing
                        End If
                    End If
                Case C_F即印刷
                    '//印刷ボタンイベント
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()
                        If mdecRec_Cnt <= 0 Then
                        Else
                            gintPrintType = 2
                            Frm印刷.ShowDialog()
                            Frm印刷.Dispose()
                            Frm印刷 = Nothing
                        End If
                    End If
                Case C_FＰＤＦ
                    '//ＰＤＦ
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()
                        If mdecRec_Cnt <= 0 Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        Else
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            ' The PDF file dialog runs first, and the print form runs only when it
                            ' returns status 0.
                            intRtn = fncPDFFile_Out()
                            If intRtn = 0 Then
                                gintPrintType = 3
                                Frm印刷.ShowDialog()
                                Frm印刷.Dispose()
                                Frm印刷 = Nothing
                            End If
                        End If
                    End If
                Case C_FＣＳＶ
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()
                        If mdecRec_Cnt <= 0 Then
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        Else
                            ' The CSV is written only when aggregated rows exist.
                            subＣＳＶ書出処理()
                        End If
                    End If
                Case Else
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Returns True unless the dialog reports an input error or neither store check box is ticked.
    ''' Both of those cases show message 17 in the key panel and return False.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        fnc実行条件チェック = True
        With gFrmプリント範囲

            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

            If .chk1_1.Checked = False And .chk1_2.Checked = False Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

        End With
    End Function

    ''' <summary>
    ''' Resets the summary form's parameters with subPara_new and fills them from the dialog. That
    ''' covers grouping by product, colour and size, and filters for store, date, 分類, 部門, 仕入先, メーカー
    ''' and product. Fncテーブル初期設定 reads gPara基本 entries 3, 5, 6, 7, 8 and 26 and the selection lists
    ''' back for its own SQL, so both queries share one set of filters. A range that covers the
    ''' whole allowed span, such as 0 to 9999, leaves blnWhereFlag off.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()

        With gFrm集計明細
            .subPara_new()

            .gintDataTableNo = 1                    ' 0:旧データテーブル（dtbMainOLD)
            ' 1:現データテーブル（dtbMain)
            .gintBaraType = C_バラ                       ' 0:バラなし
            ' 1:バラあり
            .gblnFrmDisp = True                     ' true:FORM表示
            .gintTanaDate = 0                       ' 0:来週末
            .gPara基本(3).intGroup = 0

            ' Group order 1, 2, 3 is product, then colour (entry 27 for codes, 32 for names), then
            ' size (28 for codes, 33 for names). These choices must follow gintColor_Select and
            ' gintSize_Select, because subRowData_Syori reads GCOLOR or GCOLORNM and GSIZE or
            ' GSIZENM the same way.
            .gPara基本(26).intGroup = 1             '品番

            If gintColor_Select = 0 Then
                .gPara基本(27).intGroup = 2             'カラー
            Else
                .gPara基本(32).intGroup = 2             'カラー
            End If

            If gintSize_Select = 0 Then
                .gPara基本(28).intGroup = 3             'サイズ
            Else
                .gPara基本(33).intGroup = 3             'サイズ
            End If

            ' Store filter, applied only when the store item is shown. In all-store mode (99999),
            ' a flag of 10 or 11 copies the ticked stores from the selection form. Otherwise, From
            ' 0 with To at least 99999 means no filter, and anything else, such as 1 to 20,
            ' becomes a range. With a fixed processing store, both ends are that store.
            If gudt項目Data(C_店舗).mintFlag <> 0 Then

                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(C_店舗).mintFlag = 10 Or gudt項目Data(C_店舗).mintFlag = 11 Then          '範囲入力
                        Call sub店舗_範囲_To_集計()
                    Else
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If

            End If

            ' The reference date is passed as both From and To of entry 1 while blnWhereFlag stays
            ' False.
            If gudt項目Data(C_日付).mintFlag = 1 Then
                .gPara基本(1).blnWhereFlag = False
                .gPara基本(1).lngFrom = mlngDate_S
                .gPara基本(1).lngTo = mlngDate_S
            End If

            If gudt項目Data(C_分類).mintFlag = 1 Then
                ' 分類 has no list mode. ToTxtFlag 1 means a From-to-To range; otherwise only the
                ' From value is used, so From 5 and To 8 give 5 to 5.
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then

                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(C_分類).mintToTxtFlag = 1 Then                      '範囲指定
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            ' 部門, 仕入先 and メーカー all follow one pattern. A flag of 10 or 11 copies the selection
            ' list, and a full span (0 to 9999, 999999 or 999999999) leaves the filter off.
            ' Otherwise ToTxtFlag picks either a range or the single From value.
            If gudt項目Data(C_部門).mintFlag <> 0 Then
                If gudt項目Data(C_部門).mintFlag = 10 Or gudt項目Data(C_部門).mintFlag = 11 Then          '範囲入力
                    Call sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(C_部門).mintToTxtFlag = 1 Then                    '範囲指定
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(C_仕入先).mintFlag <> 0 Then
                If gudt項目Data(C_仕入先).mintFlag = 10 Or gudt項目Data(C_仕入先).mintFlag = 11 Then          '範囲入力
                    Call sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(C_仕入先).mintToTxtFlag = 1 Then                  '範囲指定
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(C_メーカー).mintFlag <> 0 Then
                If gudt項目Data(C_メーカー).mintFlag = 10 Or gudt項目Data(C_メーカー).mintFlag = 11 Then          '範囲入力
                    Call subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(C_メーカー).mintToTxtFlag = 1 Then                '範囲指定
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(C_品番).mintFlag = 1 Then

                ' The product filter works on text. A blank From with a To at or above fifteen 'z'
                ' means no filter, and the bounds go to gstrHINBANFrom and gstrHINBANTo rather
                ' than lngFrom and lngTo.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then
                Else
                    .gPara基本(26).blnWhereFlag = True
                    If gudt項目Data(C_品番).mintToTxtFlag = 1 Then                '範囲指定
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番to.Text
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies the ticked store codes from the store selection form into gFrm集計明細. For example,
    ''' flags off, on, off, on for codes 10, 20, 30, 40 give mudtTENPO_SET {20, 40} and
    ''' mintTENPO_Free_MAX 2. ReDim to -1 starts from an empty array. When nothing is ticked the
    ''' count stays 0, and Fncテーブル初期設定 uses its BETWEEN branch instead of IN.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()
        Dim intI As Integer
        Dim intCNT As Integer
        Dim intIdx As Integer
        intCNT = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細
            intIdx = -1
            .gPara基本(3).blnWhereFlag = True
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            For intI = 0 To intCNT - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                    intIdx = intIdx + 1

                    .mintTENPO_Free_MAX = intIdx + 1
                    ReDim Preserve .mudtTENPO_SET(intIdx)
                    .mudtTENPO_SET(intIdx) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Same copying, for the ticked 部門 codes into mudtBUMON_SET.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()
        Dim intI As Integer
        Dim intCNT As Integer
        Dim intIdx As Integer
        intCNT = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細
            intIdx = -1
            .gPara基本(6).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For intI = 0 To intCNT - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                    intIdx = intIdx + 1

                    .mintBUMON_Free_MAX = intIdx + 1
                    ReDim Preserve .mudtBUMON_SET(intIdx)
                    .mudtBUMON_SET(intIdx) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Same copying, for the ticked 仕入先 codes into mudtSIIRE_SET.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()
        Dim intI As Integer
        Dim intCNT As Integer
        Dim intIdx As Integer
        intCNT = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細
            intIdx = -1
            .gPara基本(7).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True

            For intI = 0 To intCNT - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).blnSEL = True Then
                    intIdx = intIdx + 1

                    .mintSIIRE_Free_MAX = intIdx + 1
                    ReDim Preserve .mudtSIIRE_SET(intIdx)
                    .mudtSIIRE_SET(intIdx) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Same copying, for the ticked メーカー codes into mudtMAKER_SET.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()
        Dim intI As Integer
        Dim intCNT As Integer
        Dim intIdx As Integer
        intCNT = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細
            intIdx = -1
            .gPara基本(8).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For intI = 0 To intCNT - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).blnSEL = True Then
                    intIdx = intIdx + 1

                    .mintMAKER_Free_MAX = intIdx + 1
                    ReDim Preserve .mudtMAKER_SET(intIdx)
                    .mudtMAKER_SET(intIdx) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).intCd
                End If
            Next
        End With

    End Sub

    '*******************************************************************************************
    '*　機能：PDFファイル出力処理
    '*　引数：なし
    '*　戻値：書出し状態
    '*******************************************************************************************
    Private Function fncPDFFile_Out() As Integer

        ' Reuses the CSV dialog settings of gobjCommDB with PDF values, always starting in
        ' gstrIniPDF_PATH. The return value is mintCSV_Write_Status: 0 shows message 29, 1 shows
        ' message 21, 2 shows message 23 and any other value shows message 20. The Out handler
        ' runs the print form only for 0.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＰＤＦ書出し" '//ファイルタイトル
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH '//書出し場所
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".PDF" '//デフォールト名
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"  '//拡張子
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"  '//拡張子
        gobjCommDB.pfcCSV_Write_Main()

        fncPDFFile_Out = gobjCommDB.mintCSV_Write_Status
        If fncPDFFile_Out = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf fncPDFFile_Out = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf fncPDFFile_Out = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else           '//失敗
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If
    End Function

    '*******************************************************************************************
    '*　機能：サイズ割当項目の取得
    '*　引数：なし
    '*　戻値：True:正常 False:異常
    '*******************************************************************************************
    Public Function Fncサイズ割当項目取得() As Boolean
        ' Loads the six size slots from SNAME records under gIntSNAME_SIZE_WARIATE_MAIN. Slot i
        ' reads its title from sub base + 2(i - 1) and its size list from the next sub, so slot 3
        ' uses base + 4 and base + 5; base + 12 holds the slot for unmatched sizes. Returns True
        ' only when at least one slot has a list. A non-numeric code in code mode, or no list at
        ' all, shows a message and returns False, and Load then ends the program.
        Dim strData() As String
        Dim intI As Integer
        Dim intJ As Integer
        Dim bln使用 As Boolean = False

        Fncサイズ割当項目取得 = False

        gSizeData.Initialize()
        For intI = 1 To 6

            With gobjSNAME
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = gIntSNAME_SIZE_WARIATE_MAIN
                .mudtSNAME(0).mlngSUB = gIntSNAME_SIZE_WARIATE_SUB + (intI - 1) * 2
                If .fncその他名_get() = True Then
                    gSizeData(intI).strTITLE = Trim(.mudtSNAME(0).mstrNM2)
                Else
                    gSizeData(intI).strTITLE = ""
                End If
            End With

            With gobjSNAME
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = gIntSNAME_SIZE_WARIATE_MAIN
                .mudtSNAME(0).mlngSUB = gIntSNAME_SIZE_WARIATE_SUB + ((intI - 1) * 2 + 1)
                ' A slot is used only when its record exists and its list is not blank; otherwise
                ' blnUse is False and Fncサイズ索引 skips the slot.
                If .fncその他名_get() = True AndAlso Trim(.mudtSNAME(0).mstrNM2) <> "" Then
                    gSizeData(intI).blnUse = True
                    bln使用 = True
                    ' Lists are comma-separated: in code mode "1, 2,3" becomes 1, 2 and 3, and in
                    ' name mode "s, m" becomes S and M. An empty element, such as one left by a
                    ' trailing comma, is not numeric, so in code mode it ends the set-up with a
                    ' message.
                    strData = Split(Trim(.mudtSNAME(0).mstrNM2), ",")
                    If gintSize_Select = 0 Then
                        ReDim gSizeData(intI).intSIZE(strData.Length - 1)
                        For intJ = 0 To strData.Length - 1
                            If IsNumeric(Trim(strData(intJ))) Then
                                gSizeData(intI).intSIZE(intJ) = CInt(Trim(strData(intJ)))
                            Else
                                MsgBox("サイズ割当(SNAME)はコードで指定して下さい。強制終了いたします。")
                                Exit Function
                            End If
                        Next
                    Else
                        ReDim gSizeData(intI).strSIZE(strData.Length - 1)
                        For intJ = 0 To strData.Length - 1
                            gSizeData(intI).strSIZE(intJ) = Trim(strData(intJ)).ToUpper
                        Next
                    End If
                Else
                    gSizeData(intI).blnUse = False
                End If
            End With
        Next

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = gIntSNAME_SIZE_WARIATE_MAIN
            .mudtSNAME(0).mlngSUB = gIntSNAME_SIZE_WARIATE_SUB + 12
            If .fncその他名_get() = True Then
                ' With no record the value is 0, so subMain_Update drops sizes that appear in no
                ' list.
                gIntSizeOther = CInt(.mudtSNAME(0).mdecVALUE1)
            Else
                gIntSizeOther = 0
            End If
        End With
        If bln使用 Then
            Fncサイズ割当項目取得 = True
        Else
            MsgBox("サイズ割当(SNAME)を設定してから実行して下さい。強制終了いたします。")
            Exit Function
        End If

    End Function

    '*******************************************************************************************
    '*　機能：品番別在庫データテーブル初期設定
    '*　引数：なし
    '*　戻値：True:正常 False:異常
    '*******************************************************************************************
    Public Function Fncテーブル初期設定() As Boolean
        ' Loads every product, colour and size combination of the selected stores from the product
        ' master and feeds it into gdtbMain as type 1 rows. This way combinations with no stock
        ' movement still get a row, names and a price. It must run after sub集計明細_共通項目作成, which
        ' sets the filters read here, and before the aggregated rows are merged. When the query
        ' throws, it logs the SQL with the error, shows the error and returns False.
        Dim str初期SQL As String = ""
        ' Command and reader from System.Data.OracleClient, run on gobjCommDB.mcnnMate; the reader
        ' is loaded into DB_DTable in one go.
        Dim DB_COM As New System.Data.OracleClient.OracleCommand
        Dim DB_READER As System.Data.OracleClient.OracleDataReader = Nothing
        Dim DB_DTable As New DataTable
        Dim ERR_FLG As Boolean = True                               '// True =正常。False =異常

        str初期SQL = str初期SQL & "SELECT                                         " & ControlChars.CrLf
        str初期SQL = str初期SQL & "           A.CD               AS TENPO         " & ControlChars.CrLf
        ' The query groups by store, product, colour and size, so the grouped columns come out as
        ' they are and the name and price columns go through MAX.
        str初期SQL = str初期SQL & "         , MAX(A.NM)          AS TENPO_NM      " & ControlChars.CrLf

        str初期SQL = str初期SQL & "         , B.HINBAN           AS HINBAN        " & ControlChars.CrLf

        str初期SQL = str初期SQL & "         , MAX(C.NM)          AS HINBAN_NM     " & ControlChars.CrLf

        ' Code mode selects the colour code and its SNAME name. Name mode selects 0 as the code
        ' and the SYOHN colour text as the name, which matches the key column subRowData_Syori
        ' uses.
        If gintColor_Select = 0 Then
            str初期SQL = str初期SQL & "         , B.COLONO           AS COLOR         " & ControlChars.CrLf
            str初期SQL = str初期SQL & "         , MAX(SN1.NM)        AS COLOR_NM      " & ControlChars.CrLf
        Else
            str初期SQL = str初期SQL & "         , 0                  AS COLOR         " & ControlChars.CrLf
            str初期SQL = str初期SQL & "         , B.COLOR            AS COLOR_NM      " & ControlChars.CrLf
        End If
        ' The size columns follow the same split, so Fncサイズ索引 gets either a code or a name, as
        ' gintSize_Select expects.
        If gintSize_Select = 0 Then
            str初期SQL = str初期SQL & "         , B.SIZENO           AS SIZENO        " & ControlChars.CrLf
            str初期SQL = str初期SQL & "         , MAX(SN2.NM)        AS SIZE_NM       " & ControlChars.CrLf
        Else
            str初期SQL = str初期SQL & "         , 0                  AS SIZENO        " & ControlChars.CrLf
            str初期SQL = str初期SQL & "         , B.SSIZE            AS SIZE_NM       " & ControlChars.CrLf
        End If
        ' NVL turns a null price into 0 before MAX, so each combination gets its highest price, or
        ' 0.
        str初期SQL = str初期SQL & "         , MAX(NVL(B.UKINS,0)) AS UKIN          " & ControlChars.CrLf
        str初期SQL = str初期SQL & "  FROM     TENPO  A      " & ControlChars.CrLf
        str初期SQL = str初期SQL & "         , SYOHN  B      " & ControlChars.CrLf

        str初期SQL = str初期SQL & "         , HINBAN C      " & ControlChars.CrLf
        With gFrm集計明細

            ' BUMON is joined only when the 分類 filter is on, because it is needed only to compare
            ' D.GRUP with that range.
            If .gPara基本(5).blnWhereFlag = True Then
                str初期SQL = str初期SQL & "         , BUMON  D      " & ControlChars.CrLf
            End If
        End With

        If gintColor_Select = 0 Then
            str初期SQL = str初期SQL & "         , SNAME  SN1    " & ControlChars.CrLf
        End If
        If gintSize_Select = 0 Then
            str初期SQL = str初期SQL & "         , SNAME  SN2    " & ControlChars.CrLf
        End If

        ' The company and the numeric bounds are written into the SQL as literal numbers; only the
        ' product bounds are quoted text.
        str初期SQL = str初期SQL & "  WHERE    A.KAISYA         =   " & gintIni会社 & ControlChars.CrLf

        With gFrm集計明細

            If .gPara基本(3).blnWhereFlag = True Then
                ' A selection list becomes IN (...) through FncJoinInt; without one, the BETWEEN
                ' range from sub集計明細_共通項目作成 is used.
                If .mblnTenpoFree = True And .mintTENPO_Free_MAX > 0 Then

                    str初期SQL = str初期SQL & "    AND    A.CD             IN( " & FncJoinInt(.mintTENPO_Free_MAX, .mudtTENPO_SET) & " )" & ControlChars.CrLf
                Else

                    str初期SQL = str初期SQL & "    AND    A.CD       BETWEEN   " & .gPara基本(3).lngFrom & " AND " & .gPara基本(3).lngTo & ControlChars.CrLf

                End If
            End If

            str初期SQL = str初期SQL & "    AND    B.KAISYA         =   A.KAISYA          " & ControlChars.CrLf
            ' A gintSyohnTenpoLock of 0 takes product rows per store, and any other value takes
            ' the rows of store 0 for every selected store.
            If gintSyohnTenpoLock = 0 Then
                str初期SQL = str初期SQL & "    AND    B.TENPO          =   A.CD              " & ControlChars.CrLf
            Else
                str初期SQL = str初期SQL & "    AND    B.TENPO          =   0                 " & ControlChars.CrLf
            End If

            If .gPara基本(5).blnWhereFlag = True Then
                str初期SQL = str初期SQL & "    AND    D.KAISYA         =   B.KAISYA          " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    D.CD             =   B.BUMON           " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    D.GRUP     BETWEEN   " & .gPara基本(5).lngFrom & " AND " & .gPara基本(5).lngTo & ControlChars.CrLf
            End If

            If .gPara基本(6).blnWhereFlag = True Then
                If .mblnBumonFree = True And .mintBUMON_Free_MAX > 0 Then
                    str初期SQL = str初期SQL & "    AND    B.BUMON          IN( " & FncJoinInt(.mintBUMON_Free_MAX, .mudtBUMON_SET) & " )" & ControlChars.CrLf
                Else
                    str初期SQL = str初期SQL & "    AND    B.BUMON    BETWEEN   " & .gPara基本(6).lngFrom & " AND " & .gPara基本(6).lngTo & ControlChars.CrLf

                End If
            End If

            If .gPara基本(7).blnWhereFlag = True Then
                If .mblnSiireFree = True And .mintSIIRE_Free_MAX > 0 Then
                    str初期SQL = str初期SQL & "    AND    B.SIIRE          IN( " & FncJoinInt(.mintSIIRE_Free_MAX, .mudtSIIRE_SET) & " )" & ControlChars.CrLf
                Else
                    str初期SQL = str初期SQL & "    AND    B.SIIRE    BETWEEN   " & .gPara基本(7).lngFrom & " AND " & .gPara基本(7).lngTo & ControlChars.CrLf

                End If
            End If

            If .gPara基本(8).blnWhereFlag = True Then
                If .mblnMakerFree = True And .mintMAKER_Free_MAX > 0 Then
                    str初期SQL = str初期SQL & "    AND    B.MAKER          IN( " & FncJoinInt(.mintMAKER_Free_MAX, .mudtMAKER_SET) & " )" & ControlChars.CrLf
                Else
                    str初期SQL = str初期SQL & "    AND    B.MAKER    BETWEEN   " & .gPara基本(8).lngFrom & " AND " & .gPara基本(8).lngTo & ControlChars.CrLf
                End If
            End If

            ' Single quotes inside the product bounds are doubled, so AB'C becomes 'AB''C'. Only a
            ' single range is possible here, not a list.
            If .gPara基本(26).blnWhereFlag = True Then
                '　複数選択不可
                str初期SQL = str初期SQL & "    AND    B.HINBAN   BETWEEN   '" & Replace(.gstrHINBANFrom, "'", "''") & "' AND '" & Replace(.gstrHINBANTo, "'", "''") & "'" & ControlChars.CrLf
            End If

            ' Oracle (+) outer joins mean that a product missing from HINBAN, or a code missing
            ' from SNAME, still gives a row, with a null name that subRowData_Syori replaces with
            ' the unknown text. SN1 with main 8 supplies COLOR_NM and SN2 with main 6 supplies
            ' SIZE_NM. Code 0 is never matched, so it always has a null name.
            str初期SQL = str初期SQL & "    AND    C.KAISYA(+)      =   B.KAISYA          " & ControlChars.CrLf
            str初期SQL = str初期SQL & "    AND    C.MAKER(+)       =   B.MAKER           " & ControlChars.CrLf
            str初期SQL = str初期SQL & "    AND    C.HINBAN(+)      =   B.HINBAN          " & ControlChars.CrLf
            If gintColor_Select = 0 Then
                str初期SQL = str初期SQL & "    AND    SN1.KAISYA(+)    =   B.KAISYA          " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN1.MAIN(+)      =   8                 " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN1.SUB(+)       =   B.COLONO          " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN1.SUB(+)       <>  0                 " & ControlChars.CrLf
            End If

            If gintSize_Select = 0 Then
                str初期SQL = str初期SQL & "    AND    SN2.KAISYA(+)    =   B.KAISYA          " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN2.MAIN(+)      =   6                 " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN2.SUB(+)       =   B.SIZENO          " & ControlChars.CrLf
                str初期SQL = str初期SQL & "    AND    SN2.SUB(+)       <>  0                 " & ControlChars.CrLf
            End If
            ' One row is produced per store, product, colour and size. ORDER BY repeats the same
            ' columns, and gdtbMain is sorted again in subプリント実行処理.
            str初期SQL = str初期SQL & "  GROUP BY   A.CD               " & ControlChars.CrLf
            str初期SQL = str初期SQL & "           , B.HINBAN           " & ControlChars.CrLf
            If gintColor_Select = 0 Then
                str初期SQL = str初期SQL & "           , B.COLONO           " & ControlChars.CrLf
            Else
                str初期SQL = str初期SQL & "           , B.COLOR            " & ControlChars.CrLf
            End If

            If gintSize_Select = 0 Then
                str初期SQL = str初期SQL & "           , B.SIZENO           " & ControlChars.CrLf
            Else
                str初期SQL = str初期SQL & "           , B.SSIZE            " & ControlChars.CrLf
            End If
            str初期SQL = str初期SQL & "  ORDER BY   A.CD               " & ControlChars.CrLf
            str初期SQL = str初期SQL & "           , B.HINBAN           " & ControlChars.CrLf
            If gintColor_Select = 0 Then
                str初期SQL = str初期SQL & "           , B.COLONO           " & ControlChars.CrLf
            Else
                str初期SQL = str初期SQL & "           , B.COLOR            " & ControlChars.CrLf
            End If

            If gintSize_Select = 0 Then
                str初期SQL = str初期SQL & "           , B.SIZENO           " & ControlChars.CrLf
            Else
                str初期SQL = str初期SQL & "           , B.SSIZE            " & ControlChars.CrLf
            End If

        End With

        ' ログ出力
        gobjCommDB.psbログ出力("SQL:" & str初期SQL)

        ' SQLの実行
        DB_DTable.Clear()
        ' Any exception from ExecuteReader or Load is logged with the SQL and shown to the user,
        ' and it turns the result False; nothing is merged in that case.
        Try
            With DB_COM
                .CommandText = str初期SQL
                .Connection = gobjCommDB.mcnnMate
            End With

            DB_READER = DB_COM.ExecuteReader()
            DB_DTable.Load(DB_READER, LoadOption.OverwriteChanges)

        Catch oExcept As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, str初期SQL, oExcept)
            MsgBox("品番別在庫データの取得に失敗しました。" & ControlChars.CrLf & oExcept.Message)
            ERR_FLG = False
        End Try

        ' Closes the reader if it was opened and is still open, including after an exception.
        If DB_READER IsNot Nothing AndAlso DB_READER.IsClosed = False Then
            DB_READER.Close()
        End If

        If ERR_FLG = True Then
            Dim intI As Integer

            '// DTABLE→DTABLE変換
            For intI = 0 To DB_DTable.Rows.Count - 1
                ' Each result row is merged as type 1 into per-store rows, store 99999 rows or
                ' both, following the check boxes that subプリント実行処理 read earlier.
                subRowData_Syori(DB_DTable.Rows(intI), 1)
            Next

            DB_READER.Close()

        End If

        Return ERR_FLG

    End Function

    '*******************************************************************************************
    Private Function FncJoinInt(ByVal intMAX As Integer, ByVal intArray() As Integer) As String
        ' Joins the first intMAX entries with commas, so {20, 40} with 2 gives "20,40", and 0 or
        ' less gives "". An intMAX past the array's end throws IndexOutOfRangeException.
        Dim intI As Integer
        FncJoinInt = ""
        If intMAX > 0 Then
            For intI = 0 To intMAX - 1
                If intI <> 0 Then
                    FncJoinInt = FncJoinInt & ","
                End If
                FncJoinInt = FncJoinInt & intArray(intI)
            Next

        End If
    End Function
    '*******************************************************************************************

    '*******************************************************************************************
    Private Function FncJoinStr(ByVal intMAX As Integer, ByVal strArray() As String) As String
        ' Same join for strings, with no quoting added around the entries.
        Dim intI As Integer
        FncJoinStr = ""
        If intMAX > 0 Then
            For intI = 0 To intMAX - 1
                If intI <> 0 Then
                    FncJoinStr = FncJoinStr & ","
                End If
                FncJoinStr = FncJoinStr & strArray(intI)
            Next

        End If
    End Function
    '*******************************************************************************************

    '*******************************************************************************************
    '*　機能：品番別在庫の取得
    '*　引数：なし
    '*　戻値：True:正常 False:異常・中止
    '*******************************************************************************************
    Private Function Fnc在庫取得() As Boolean
        ' Order of a run: filters first, master rows second, then the summary form, whose
        ' aggregated rows are merged last. A database error in the master query or a cancel in the
        ' summary form returns False, and after a cancel the summary rows are not merged.
        Fnc在庫取得 = True

        Call sub集計明細_共通項目作成()

        Fnc在庫取得 = Fncテーブル初期設定()              '//DB初期処理

        If Fnc在庫取得 = False Then
            Exit Function
        End If

        With gFrm集計明細
            ' Request settings for gFrm集計明細: the gPara取得 and gPara明細 entries are switched on
            ' before ShowDialog, and gudtOutTable_1 is read only after it returns.
            .gblnBumonZkubnNot2 = gblnBumonZkubnNot2
            .gPara取得(41).blnGetFlag = True                    '明細１行目
            .gPara取得(1).blnGetFlag = True
            .gPara取得(1).intTotal41 = 1
            .gPara取得(7).blnGetFlag = True
            .gPara取得(7).intTotal41 = 1
            .gPara取得(8).blnGetFlag = True
            .gPara取得(8).intTotal41 = 1
            .gPara取得(9).blnGetFlag = True
            .gPara取得(9).intTotal41 = 1
            .gPara取得(10).blnGetFlag = True
            .gPara取得(10).intTotal41 = 1
            .gPara取得(11).blnGetFlag = True
            .gPara取得(11).intTotal41 = -1
            .gPara取得(12).blnGetFlag = True
            .gPara取得(12).intTotal41 = -1

            ' 明細表（店別商品別売上）
            .gPara明細(1).blnGetFlag = True                  ' 店舗ＣＤ
            .gPara明細(2).blnGetFlag = True                  ' 商品ＣＤ
            .gPara明細(15).blnGetFlag = True                  ' 売上＿数量

            .ShowDialog()

            If .gblnCancel = False Then
                ' Only aggregated rows are counted, not master rows. A run that finds master
                ' combinations but no stock movement therefore still counts 0 and produces no
                ' output.
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                Call subdtbData_To_dtbMain_Syori()           ' UpDate gdtbMain
            Else
                Fnc在庫取得 = False
            End If

        End With
    End Function

    '*******************************************************************************************
    '*　機能：実行処理
    '*　引数：なし
    '*　戻値：なし
    '*******************************************************************************************
    Private Sub subプリント実行処理()
        ' Full run for one key press. Progress moves through seven steps, and the store and
        ' zero-stock choices are copied into globals before anything is merged. Both work tables
        ' are emptied, the reference date is read, stock is fetched and gdtbMain is sorted into a
        ' new table. When nothing was found, message 15 is shown and the focus is returned to the
        ' dialog.
        Dim strSort As String = ""
        Dim Status As Boolean = True
        Dim dtbData As DataTable
        Dim drvwMain As DataView
        Dim drowMain As DataRowView

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 7
            .CntFP.mcntFPintPbar(1) = 1

            .CntFP.cntsubFP_Disp(6)

            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            ' These three globals must be set before Fnc在庫取得, because subRowData_Syori and
            ' fncCSV_Write_Item read them.
            gblnItemTenpo = gFrmプリント範囲.chk1_1.Checked
            gblnAllTenpo = gFrmプリント範囲.chk1_2.Checked
            gblnZeroOutput = gFrmプリント範囲.rbn1_2.Checked

            ' Rows from the previous run are removed; the columns and keys stay.
            gdtbMain.Clear()
            gdtbHinban.Clear()
            mdecRec_Cnt = 0

            ' Text such as yyyy/mm/dd loses its slashes and is converted to Long by implicit
            ' conversion. Text that is still not a number after that throws InvalidCastException.
            mlngDate_S = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            mlngDate_E = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)
            Status = Fnc在庫取得()

            If Status = True Then

                '//プログレスバー処理
                .CntFP.mcntFPintPbar(1) = 6
                .CntFP.cntsubFP_Disp(6)


                ' The DefaultView is sorted by store, product and the colour key column, and its
                ' rows are imported in that order into an empty clone with the same columns and
                ' primary key. For example, stores 99999, 1 and 3 come out as 1, 3, 99999, so the
                ' total rows end up last.
                drvwMain = gdtbMain.DefaultView
                dtbData = gdtbMain.Clone()
                If gintColor_Select = 0 Then
                    strSort = "TENPO , HINBAN , COLOR "
                Else
                    strSort = "TENPO , HINBAN , COLOR_NM "
                End If
                drvwMain.Sort = strSort
                For Each drowMain In drvwMain

                    dtbData.ImportRow(drowMain.Row)

                Next
                gdtbMain.Clear()
                ' gdtbMain now refers to the sorted copy, which keeps the schema, so the next
                ' run's Clear and Rows.Find work on it; gdtbHinban is not sorted.
                gdtbMain = dtbData

                '//プログレスバー処理
                .CntFP.mcntFPintPbar(1) = 7
                .CntFP.cntsubFP_Disp(6)

                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)

                ' When nothing was found: message 15 is shown, the focus goes to the store From
                ' box if it is enabled and otherwise to the date, and the progress bar is reset.
                If mdecRec_Cnt = 0 Then
                    With gobjCommDB
                        If .FncGET_MSG(15, 15) = True Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    If gFrmプリント範囲.txt店舗From.Enabled = True Then
                        gFrmプリント範囲.txt店舗From.Focus()
                    Else
                        gFrmプリント範囲.txt日付From.Focus()
                    End If
                    .CntFP.mcntFPintPbar(1) = 0
                    .CntFP.cntsubFP_Disp(6)
                End If
            End If
            ' Progress and message are cleared on every path, whether the run succeeded, found
            ' nothing or failed.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
        End With
    End Sub

#End Region

End Class
