' Holds the shared state for program MT2491: settings fields prefixed Ini that are filled outside
' this module, integer codes for function-key actions and screen controls, module-level
' master-data helper objects and DataTables, and parameter arrays for the summary-detail and
' print-range forms. The name-lookup functions all follow one order: set the company and code keys
' on a shared helper object, call its check method, and then read the name field. If the check
' fails, they return the first text of message 87 from the common DB object. If that message
' lookup also fails, they return an empty string. Each helper is a single instance created once
' here, so every call overwrites the keys the previous call left on it.
Option Strict On
Option Explicit On 
Imports System.Data.OracleClient
Imports clsCommDB
Imports clsTENPO
Imports clsDBNRI
Imports clsBUNRI
Imports clsBUMON
Imports clsSIIRE
Imports clsMAKER
Imports clsHINBAN
Imports clsSYOHN
Imports clsSNAME
Imports clsSYSTM
Imports frmMASTER_GET
Imports Frm集計明細
Imports Frmプリント範囲
Imports cls共通

Module ModMT2491_Main

    'パブリック変数
    Public gstrName As String = "NNS_MATE"
    Public gstrVER As String = ""
    Public gstrPGMID As String = "MT2491"

    ''' <summary>
    ''' Pairs a lower and an upper bound as strings, for range conditions entered as From and To.
    ''' </summary>
    Public Structure FromToData
        Dim strFrom As String
        Dim strTo As String
    End Structure

    ''' <summary>
    ''' Describes one size set: a use flag, a title, and parallel arrays of size codes and size
    ''' names; both arrays are Nothing until code allocates them.
    ''' </summary>
    Public Structure SizeData
        Dim blnUse As Boolean
        Dim strTITLE As String
        Dim intSIZE() As Integer
        Dim strSIZE() As String
    End Structure

    ''' <summary>
    ''' Identifies one stock item by store, item number, color and size, each with its display name;
    ''' gItemData keeps one such item.
    ''' </summary>
    Public Structure ZaikoData
        Dim intTENPO As Integer
        Dim strTENPO_NM As String
        Dim strHINBAN As String
        Dim strHINBAN_NM As String
        Dim intCOLOR As Integer
        Dim strCOLOR_NM As String
        Dim intSIZE As Integer
        Dim strSIZE_NM As String
    End Structure

    'サブシステム別変数
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long                                'ログイン担当者

    Public gintInt複数起動 As Integer                           '複数起動制御用


    Public gstrIniオラクル As String
    ''' <summary>
    ''' CSV read and write folders, each paired with a last-used path and a last-used number.
    ''' </summary>
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer

    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String

    Public gintIni週開始曜日 As Integer

    Public gintIniTotalPage As Integer

    Public gHeaderTitle As String

    Public gstrAPL_PATH As String

    Public gintSTART_Date As Integer

    Public gintSTART_Time As Integer

    Public gint期首 As Integer
    Public gint締日 As Integer

    Public gintSyohnTenpoLock As Integer    'Ｋマスター店舗参照固定
    Public gintSENMON As Integer

    Public gblnItemTenpo As Boolean

    '処理区分
    Public Const C_F終了 As Integer = 1
    Public Const C_F中止 As Integer = 3
    Public Const C_F印刷 As Integer = 5
    Public Const C_F即印刷 As Integer = 6
    Public Const C_FＰＤＦ As Integer = 7
    Public Const C_FＣＳＶ As Integer = 8
    Public Const C_F実行 As Integer = 12
    Public Const C_F担当 As Integer = 13
    Public Const C_F設定 As Integer = 17

    'フォーカスコントロール
    Public Const C_店舗 As Integer = 1
    Public Const C_年月 As Integer = 2
    Public Const C_日付 As Integer = 3
    Public Const C_大分 As Integer = 4
    Public Const C_分類 As Integer = 5
    Public Const C_部門 As Integer = 6
    Public Const C_仕入先 As Integer = 7
    Public Const C_メーカー As Integer = 8
    Public Const C_商品 As Integer = 9
    Public Const C_得意先 As Integer = 10
    Public Const C_担当者 As Integer = 11
    Public Const C_担当者変更 As Integer = 91
    Public Const C_クラス As Integer = 12
    Public Const C_委託 As Integer = 13
    Public Const C_レポート As Integer = 14
    Public Const C_レジ As Integer = 15
    Public Const C_品番 As Integer = 16
    Public Const C_カラー As Integer = 17
    Public Const C_サイズ As Integer = 18
    Public Const C_季節 As Integer = 19
    Public Const C_年月日 As Integer = 20
    Public Const C_年月日２ As Integer = 21
    Public Const C_年月日３ As Integer = 22
    Public Const C_年月日４ As Integer = 23
    Public Const C_年月日５ As Integer = 24
    Public Const C_カラー名称 As Integer = 25
    Public Const C_サイズ名称 As Integer = 26
    Public Const C_店舗１ As Integer = 27
    Public Const C_テンダー As Integer = 28

    ''' <summary>
    ''' From-field ids follow the rule 2n-1 for focus id n, so C_店舗 (1) gives 1, C_担当者 (11) gives 21
    ''' and C_テンダー (28) gives 55; keep this rule when adding a field.
    ''' </summary>
    Public Const C_店舗F As Integer = 1
    Public Const C_年月F As Integer = 3
    Public Const C_日付F As Integer = 5
    Public Const C_大分F As Integer = 7
    Public Const C_分類F As Integer = 9
    Public Const C_部門F As Integer = 11
    Public Const C_仕入先F As Integer = 13
    Public Const C_メーカーF As Integer = 15
    Public Const C_商品F As Integer = 17
    Public Const C_得意先F As Integer = 19
    Public Const C_担当者F As Integer = 21
    Public Const C_クラスF As Integer = 23
    Public Const C_委託F As Integer = 25
    Public Const C_レポートF As Integer = 27
    Public Const C_レジF As Integer = 29
    Public Const C_品番F As Integer = 31
    Public Const C_カラーF As Integer = 33
    Public Const C_サイズF As Integer = 35
    Public Const C_季節F As Integer = 37
    Public Const C_年月日F As Integer = 39
    Public Const C_年月日２F As Integer = 41
    Public Const C_年月日３F As Integer = 43
    Public Const C_年月日４F As Integer = 45
    Public Const C_年月日５F As Integer = 47
    Public Const C_カラー名称F As Integer = 49
    Public Const C_サイズ名称F As Integer = 51
    Public Const C_店舗１F As Integer = 53
    Public Const C_テンダーF As Integer = 55

    ''' <summary>
    ''' To-field ids are 2n, always one above the matching From id, for example C_年月 (2) gives 4 and
    ''' C_テンダー (28) gives 56.
    ''' </summary>
    Public Const C_店舗T As Integer = 2
    Public Const C_年月T As Integer = 4
    Public Const C_日付T As Integer = 6
    Public Const C_大分T As Integer = 8
    Public Const C_分類T As Integer = 10
    Public Const C_部門T As Integer = 12
    Public Const C_仕入先T As Integer = 14
    Public Const C_メーカーT As Integer = 16
    Public Const C_商品T As Integer = 18
    Public Const C_得意先T As Integer = 20
    Public Const C_担当者T As Integer = 22
    Public Const C_クラスT As Integer = 24
    Public Const C_委託T As Integer = 26
    Public Const C_レポートT As Integer = 28
    Public Const C_レジT As Integer = 30
    Public Const C_品番T As Integer = 32
    Public Const C_カラーT As Integer = 34
    Public Const C_サイズT As Integer = 36
    Public Const C_季節T As Integer = 38
    Public Const C_年月日T As Integer = 40
    Public Const C_年月日２T As Integer = 42
    Public Const C_年月日３T As Integer = 44
    Public Const C_年月日４T As Integer = 46
    Public Const C_年月日５T As Integer = 48
    Public Const C_カラー名称T As Integer = 50
    Public Const C_サイズ名称T As Integer = 52
    Public Const C_店舗１T As Integer = 54
    Public Const C_テンダーT As Integer = 56

    ''' <summary>
    ''' Free-input ids start at 101, above both the From/To range (1 to 56) and the value 91, so
    ''' they cannot collide with them.
    ''' </summary>
    Public Const C_店舗Free As Integer = 101
    Public Const C_部門Free As Integer = 102
    Public Const C_仕入先Free As Integer = 103
    Public Const C_メーカーFree As Integer = 104
    Public Const C_季節Free As Integer = 105
    Public Const C_店舗１Free As Integer = 106

    ''' <summary>
    ''' Check, radio and header indices start at 1 and match the upper bounds of
    ''' gudtチェックボックス項目Data(2), gudtラジオボックス項目Data(3) and gudt帳票ヘッダー項目Data(4), so element 0 of those
    ''' arrays is not addressed by these constants.
    ''' </summary>
    Public Const C_チェック1 As Integer = 1
    Public Const C_チェック2 As Integer = 2

    Public Const C_ラジオ1 As Integer = 1
    Public Const C_ラジオ2 As Integer = 2
    Public Const C_ラジオ3 As Integer = 3

    Public Const C_ヘッダー1 As Integer = 1
    Public Const C_ヘッダー2 As Integer = 2
    Public Const C_ヘッダー3 As Integer = 3
    Public Const C_ヘッダー4 As Integer = 4

    Public Const C_基本 As Integer = 0
    Public Const C_バラ As Integer = 1

    '独自変数
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    Public gintPrintType As Integer                             '全体印字／明細印字

    Public gintRbnFlag As Integer
    Public gintRbnFlag2 As Integer
    Public gstrPrinterNm As String                              'プリンター名称
    Public gHandle As IntPtr                                    'プレビュー用

    Public mblnFromTo As Boolean
    Public gblnBumonZkubnNot2 As Boolean


    ''' <summary>
    ''' Declared with upper bound 6, so it has seven elements, indices 0 to 6; each element starts
    ''' with blnUse False and Nothing arrays.
    ''' </summary>
    Public gSizeData() As SizeData = New SizeData(6) {}         'クラス別のサイズを保持

    'クラスの初期色
    Public gcolF表示 As System.Drawing.Color = System.Drawing.Color.FromArgb(40, 255, 40)
    Public gcolF即印字 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 130, 0)
    Public gcolFＰＤＦ As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 130)
    Public gcolFＣＳＶ As System.Drawing.Color = System.Drawing.Color.FromArgb(0, 130, 255)
    Public gcolB表示 As System.Drawing.Color = System.Drawing.Color.FromArgb(190, 255, 190)
    Public gcolB即印字 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 190)
    Public gcolBＰＤＦ As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 190, 255)
    Public gcolBＣＳＶ As System.Drawing.Color = System.Drawing.Color.FromArgb(190, 255, 255)

    Public gblnAllTenpo As Boolean
    Public gblnZeroOutput As Boolean    'Ｖ１．０４

    Public gIntSNAME_SIZE_WARIATE_MAIN As Integer = 999
    Public gIntSNAME_SIZE_WARIATE_SUB As Integer = 130

    Public gintColor_Select As Integer      '条件選択画面表示カラー　1:全てカラー、2:個別カラー、3:カラー1
    Public gintSize_Select As Integer       'サイズ選択区分　1:全てサイズ、2:個別サイズ、3:サイズ1:サイズ6
    Public gIntSizeOther As Integer         '1:その他のあるサイズ、　0:その他のないサイズ
    Public gItemData As ZaikoData

    ''' <summary>
    ''' Main result and item-number tables start empty and are shared by every form that reads these
    ''' globals.
    ''' </summary>
    Public gdtbMain As New DataTable
    Public gdtbHinban As New DataTable

    Public gcntFP As New cntFkeyPanel.cntFkeyPanel

    'クラス生成
    Public mcnnMate As New OracleConnection
    Public gobjCommDB As New mclsCommDB
    Public gobjTenpo As New mclsTENPO
    Public gobjDbnri As New mclsDBNRI
    Public gobjBunri As New mclsBUNRI
    Public gobjBumon As New mclsBUMON
    Public gobjSiire As New mclsSIIRE
    Public gobjMaker As New mclsMAKER
    Public gobjHinban As New mclsHINBAN
    Public gobjSyohn As New mclsSYOHN                                            'クラスの生成
    Public gobjSNAME As New mclsSNAME
    Public gobjSystm As New mclsSYSTM
    Public gFrmMs_Get As New mfrmMASTER_GET
    Public gFrm集計明細 As New mFrm集計明細
    Public gFrmプリント範囲 As New mFrmプリント範囲
    Public gobjPassWord As New mFrmPassWord
    Public gobj日付管理 As New mCls日付管理

    Public gdtbTenpo As New DataTable
    Public gdtbDbnri As New DataTable
    Public gdtbBunri As New DataTable
    Public gdtbBumon As New DataTable
    Public gdtbSiire As New DataTable
    Public gdtbMaker As New DataTable
    Public gdtbTanto As New DataTable
    Public gdtbSyohn As New DataTable
    Public gdtbKmf As New DataTable

    Public gdtbClass As New DataTable

    ''' <summary>
    ''' Parameter arrays for the summary-detail form; bounds 20, 12, 50 and 5 give 21, 13, 51 and 6
    ''' elements.
    ''' </summary>
    Public gPara基本明細(20) As mFrm集計明細.基本項目              'パラメータセット用
    Public gpara明細明細(12) As mFrm集計明細.明細項目
    Public gpara取得明細(50) As mFrm集計明細.取得項目
    Public gparaソート明細(5) As mFrm集計明細.ソート項目

    Public gudtCommandData(5) As mFrmプリント範囲.Command項目                    'コマンドボタン情報

    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目                                    'ヘッダーボックス情報
    Public gudtチェックボックス項目Data(2) As mFrmプリント範囲.チェックボックス項目             'チェックボックス情報
    Public gudtラジオボックス項目Data(3) As mFrmプリント範囲.チェックボックス項目               'ラジオボックス情報
    ''' <summary>
    ''' Upper bound 28 gives indices 0 to 28, so the focus ids C_店舗 through C_テンダー (1 to 28) fit as
    ''' indexes.
    ''' </summary>
    Public gudt項目Data(28) As mFrmプリント範囲.項目

    ''' <summary>
    ''' A second date-management instance, separate from gobj日付管理; state set on one is not seen
    ''' through the other.
    ''' </summary>
    Public g日付管理 As New mCls日付管理

    ''' <summary>
    ''' Returns a store name for intCd within the configured company. If the code is not found, it
    ''' returns message 87's text instead; for example, for an unknown code with message 87
    ''' available, the result is mstrMsg_1 rather than "".
    ''' </summary>
    Public Function gFnc店舗名称取得(ByVal intCd As Integer) As String

        ' Preset so the function returns an empty string when both the store check and the message
        ' lookup fail.
        gFnc店舗名称取得 = ""

        With gobjTenpo
            ' The company key must be set before fncTENPO_Check, because the check runs against
            ' the fields currently on the shared gobjTenpo.
            .mintKAISYA = gintIni会社
            .mintCD = intCd
            If .fncTENPO_Check = True Then
                gFnc店舗名称取得 = .mstrTENPO_Name
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFnc店舗名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With

    End Function

    ''' <summary>
    ''' Department-name lookup for intCd; same order and fallback as the store lookup, using
    ''' gobjBumon.
    ''' </summary>
    Public Function gFnc部門名称取得(ByVal intCd As Integer) As String

        gFnc部門名称取得 = ""

        With gobjBumon
            .mintKaisya = gintIni会社
            .mintCd = intCd
            If .fncBumon_Check = True Then
                gFnc部門名称取得 = .mstrBumon_Name
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFnc部門名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With

    End Function

    ''' <summary>
    ''' Maker-name lookup for intCd; the company and code keys on the shared gobjMaker are
    ''' overwritten on each call.
    ''' </summary>
    Public Function gFncメーカー名称取得(ByVal intCd As Integer) As String

        gFncメーカー名称取得 = ""

        With gobjMaker
            .mintKaisya = gintIni会社
            .mintCd = intCd
            If .fncMaker_Check = True Then
                gFncメーカー名称取得 = .mstrMaker_Name
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFncメーカー名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With

    End Function

    ''' <summary>
    ''' Classification-name lookup; returns mstrBUNRI_Name on success, else message 87 text, else
    ''' "".
    ''' </summary>
    Public Function gFnc分類名称取得(ByVal intCd As Integer) As String
        gFnc分類名称取得 = ""

        With gobjBunri
            .mintKAISYA = gintIni会社
            .mintCD = intCd
            If .fncBUNRI_Check = True Then
                gFnc分類名称取得 = .mstrBUNRI_Name
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFnc分類名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With

    End Function

    ''' <summary>
    ''' Item-number name lookup keyed by a string rather than an integer; it uses Fnc品番_Check_2 and
    ''' reads mstrHINBAN_NM.
    ''' </summary>
    Public Function gFnc品番名称取得(ByVal strHinban As String) As String
        gFnc品番名称取得 = ""

        With gobjHinban
            .mintKAISYA = gintIni会社
            .mstrHINBAN = strHinban

            If .Fnc品番_Check_2 = True Then
                gFnc品番名称取得 = .mstrHINBAN_NM
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFnc品番名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With
    End Function

    ''' <summary>
    ''' Color-name lookup through the shared name helper, writing only element 0 of mudtSNAME. The
    ''' main key is fixed at 8 and the color code is the sub key; fncその他名_get then returns the name
    ''' in element 0.
    ''' </summary>
    Public Function gFncカラー名称取得(ByVal intCOLOR As Integer) As String
        gFncカラー名称取得 = ""

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 8
            .mudtSNAME(0).mlngSUB = intCOLOR

            If .fncその他名_get() = True Then
                gFncカラー名称取得 = .mudtSNAME(0).mstrNM
            Else
                With gobjCommDB
                    If .FncGET_MSG(87, 87) = True Then
                        gFncカラー名称取得 = .mstrMsg_1
                    End If
                End With
            End If
        End With


    End Function

    ''' <summary>
    ''' Thirty header-name strings for one report header; gudt帳票ヘッダー項目Data holds five of these.
    ''' </summary>
    Public Structure 帳票ヘッダー項目
        'ヘッダー
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure


End Module
