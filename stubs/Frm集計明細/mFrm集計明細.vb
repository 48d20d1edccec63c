'*******************************************************************************************
'* Stand-in for the stock aggregation dialog. It totals the stock movements in ZAIKO for the
'* parameters that the program sets, one row for each group, into gudtOutTable_1. With
'* gblnFrmDisp it shows a small progress form with a 中止 button while the query runs.
'*******************************************************************************************
Imports clsCommDB

Namespace Frm集計明細

    Public Class mFrm集計明細
        Inherits Form

        Public Structure 基本項目
            Dim intGroup As Integer                 '集計順（0:集計しない）
            Dim blnWhereFlag As Boolean             '条件の有無
            Dim lngFrom As Long
            Dim lngTo As Long
        End Structure

        Public Structure 取得項目
            Dim blnGetFlag As Boolean               '取得の有無
            Dim intTotal41 As Integer               '合計41への符号（1:加算 -1:減算）
        End Structure

        Public Structure 明細項目
            Dim blnGetFlag As Boolean
        End Structure

        Public Structure ソート項目
            Dim intSort As Integer
        End Structure

        Public gcnnMate As OracleConnection
        Public gobjCommDB As mclsCommDB

        Public gPara基本(50) As 基本項目
        Public gPara取得(50) As 取得項目
        Public gPara明細(20) As 明細項目
        Public gParaソート(5) As ソート項目

        Public gstrHINBANFrom As String
        Public gstrHINBANTo As String

        Public mudtTENPO_SET() As Integer
        Public mintTENPO_Free_MAX As Integer
        Public mblnTenpoFree As Boolean
        Public mudtBUMON_SET() As Integer
        Public mintBUMON_Free_MAX As Integer
        Public mblnBumonFree As Boolean
        Public mudtSIIRE_SET() As Integer
        Public mintSIIRE_Free_MAX As Integer
        Public mblnSiireFree As Boolean
        Public mudtMAKER_SET() As Integer
        Public mintMAKER_Free_MAX As Integer
        Public mblnMakerFree As Boolean

        Public gblnBumonZkubnNot2 As Boolean
        Public gintDataTableNo As Integer
        Public gintBaraType As Integer
        Public gblnFrmDisp As Boolean
        Public gintTanaDate As Integer

        Public gblnCancel As Boolean
        Public gudtOutTable_1 As New DataTable

        ''' <summary>
        ''' Group columns: parameter slot, ZAIKO column and the name it comes back under.
        ''' </summary>
        Private Shared ReadOnly mudtGroup(,) As String = {{"26", "HINBAN", "GHINBAN"}, {"27", "COLONO", "GCOLOR"}, {"28", "SIZENO", "GSIZE"},
                                                          {"32", "COLOR", "GCOLORNM"}, {"33", "SSIZE", "GSIZENM"}}

        Private mDB_COM As OracleCommand
        Private WithEvents mbgwQuery As New System.ComponentModel.BackgroundWorker
        Private WithEvents mbtn中止 As New Button

        Public Sub New()
            Me.Text = "集計中"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.ControlBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(260, 90)
            Dim lbl As New Label With {.Text = "在庫を集計しています。", .Location = New Point(20, 15), .AutoSize = True}
            mbtn中止.Text = "中止"
            mbtn中止.Location = New Point(90, 45)
            Me.Controls.Add(lbl)
            Me.Controls.Add(mbtn中止)
            subPara_new()
        End Sub

        '---------------------------------------------------------------------------------------
        '//パラメータ初期化
        '---------------------------------------------------------------------------------------
        Public Sub subPara_new()
            ReDim gPara基本(50)
            ReDim gPara取得(50)
            ReDim gPara明細(20)
            ReDim gParaソート(5)
            gstrHINBANFrom = ""
            gstrHINBANTo = ""
            ReDim mudtTENPO_SET(-1)
            ReDim mudtBUMON_SET(-1)
            ReDim mudtSIIRE_SET(-1)
            ReDim mudtMAKER_SET(-1)
            mintTENPO_Free_MAX = 0
            mintBUMON_Free_MAX = 0
            mintSIIRE_Free_MAX = 0
            mintMAKER_Free_MAX = 0
            mblnTenpoFree = False
            mblnBumonFree = False
            mblnSiireFree = False
            mblnMakerFree = False
            gblnBumonZkubnNot2 = False
        End Sub

        ''' <summary>
        ''' Runs the aggregation: behind the progress form when gblnFrmDisp is True, else at once.
        ''' </summary>
        Public Shadows Function ShowDialog() As DialogResult
            gblnCancel = False
            gudtOutTable_1 = New DataTable
            mDB_COM = fnc集計SQL()
            If gblnFrmDisp Then
                mbtn中止.Enabled = True
                Return MyBase.ShowDialog()
            End If
            Try
                subQuery()
            Catch ex As Exception
                subQuery_Error(ex)
            End Try
            Return DialogResult.OK
        End Function

        Private Sub mFrm集計明細_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            mbgwQuery.RunWorkerAsync()
        End Sub

        Private Sub mbgwQuery_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mbgwQuery.DoWork
            subQuery()
        End Sub

        Private Sub mbgwQuery_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mbgwQuery.RunWorkerCompleted
            If gblnCancel Then
                gudtOutTable_1 = New DataTable
            ElseIf e.Error IsNot Nothing Then
                subQuery_Error(e.Error)
            End If
            Me.DialogResult = DialogResult.OK
        End Sub

        Private Sub mbtn中止_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtn中止.Click
            gblnCancel = True
            mbtn中止.Enabled = False
            mDB_COM.Cancel()
        End Sub

        Private Sub subQuery()
            Using DB_READER As OracleDataReader = mDB_COM.ExecuteReader()
                gudtOutTable_1.Load(DB_READER)
            End Using
        End Sub

        Private Sub subQuery_Error(ByVal ex As Exception)
            gblnCancel = True
            gudtOutTable_1 = New DataTable
            gobjCommDB.psbログ出力ERR("Frm集計明細", mDB_COM.CommandText, ex)
            MsgBox("在庫の集計に失敗しました。" + vbCrLf + ex.Message)
        End Sub

        '---------------------------------------------------------------------------------------
        '//集計ＳＱＬ作成
        '---------------------------------------------------------------------------------------
        Private Function fnc集計SQL() As OracleCommand
            Dim DB_COM As New OracleCommand With {.Connection = gcnnMate}
            Dim strGroup As String = "Z.TENPO"
            Dim strSelect As String = "Z.TENPO AS GTENPO"
            Dim strSign As New List(Of String)
            Dim strWhere As String = " WHERE Z.KAISYA = :KAISYA"
            Dim intI As Integer

            DB_COM.Parameters.Add(New OracleParameter("KAISYA", CInt(gobjCommDB.Xml初期設定.Xml会社)))

            '集計項目（intGroup 順）
            Dim lstGroup As New SortedList(Of Integer, Integer)
            For intI = 0 To mudtGroup.GetUpperBound(0)
                If gPara基本(CInt(mudtGroup(intI, 0))).intGroup > 0 Then lstGroup.Add(gPara基本(CInt(mudtGroup(intI, 0))).intGroup, intI)
            Next
            For Each intG As Integer In lstGroup.Values
                strSelect &= ", Z." & mudtGroup(intG, 1) & " AS " & mudtGroup(intG, 2)
                strGroup &= ", Z." & mudtGroup(intG, 1)
            Next

            '取得区分と符号
            For intI = 0 To gPara取得.Length - 1
                If intI <> 41 AndAlso gPara取得(intI).blnGetFlag Then
                    strSign.Add("(:K" & intI & ", :S" & intI & ")")
                    DB_COM.Parameters.Add(New OracleParameter("K" & intI, intI))
                    DB_COM.Parameters.Add(New OracleParameter("S" & intI, gPara取得(intI).intTotal41))
                End If
            Next
            If strSign.Count = 0 Then strSign.Add("(NULL::integer, 0)")

            '基準日
            If gPara基本(1).lngTo > 0 Then
                strWhere &= " AND Z.HIZUKE <= :HIZUKE"
                DB_COM.Parameters.Add(New OracleParameter("HIZUKE", gPara基本(1).lngTo))
            End If
            strWhere &= fnc条件(DB_COM, 3, "Z.TENPO", mblnTenpoFree, mintTENPO_Free_MAX, mudtTENPO_SET)
            strWhere &= fnc条件(DB_COM, 5, "D.GRUP", False, 0, Nothing)
            strWhere &= fnc条件(DB_COM, 6, "Z.BUMON", mblnBumonFree, mintBUMON_Free_MAX, mudtBUMON_SET)
            strWhere &= fnc条件(DB_COM, 7, "Z.SIIRE", mblnSiireFree, mintSIIRE_Free_MAX, mudtSIIRE_SET)
            strWhere &= fnc条件(DB_COM, 8, "Z.MAKER", mblnMakerFree, mintMAKER_Free_MAX, mudtMAKER_SET)
            If gPara基本(26).blnWhereFlag Then
                strWhere &= " AND Z.HINBAN BETWEEN :HINBANF AND :HINBANT"
                DB_COM.Parameters.Add(New OracleParameter("HINBANF", gstrHINBANFrom))
                DB_COM.Parameters.Add(New OracleParameter("HINBANT", gstrHINBANTo))
            End If
            If gblnBumonZkubnNot2 Then
                strWhere &= " AND COALESCE(D.ZKUBN, 0) <> 2"
            End If

            DB_COM.CommandText = "SELECT " & strSelect &
                                 ", SUM(Z.KOSU * G.SGN) AS TOT1_KOSU, SUM(Z.UKEI * G.SGN) AS TOT1_UKEI_S, SUM(Z.DKEI * G.SGN) AS TOT1_DKEI" &
                                 " FROM ZAIKO Z JOIN (VALUES " & String.Join(", ", strSign) & ") AS G (KBN, SGN) ON G.KBN = Z.KBN" &
                                 " LEFT JOIN BUMON D ON D.KAISYA = Z.KAISYA AND D.CD = Z.BUMON" &
                                 strWhere & " GROUP BY " & strGroup & " ORDER BY " & strGroup
            Return DB_COM
        End Function

        ''' <summary>
        ''' One condition: the code list when it is free and not empty, else From to To.
        ''' </summary>
        Private Function fnc条件(ByVal DB_COM As OracleCommand, ByVal intNo As Integer, ByVal strColumn As String,
                                 ByVal blnFree As Boolean, ByVal intMAX As Integer, ByVal intSET() As Integer) As String
            If Not gPara基本(intNo).blnWhereFlag Then Return ""
            If blnFree AndAlso intMAX > 0 Then
                Dim strList As New List(Of String)
                For intI As Integer = 0 To intMAX - 1
                    strList.Add(":L" & intNo & "_" & intI)
                    DB_COM.Parameters.Add(New OracleParameter("L" & intNo & "_" & intI, intSET(intI)))
                Next
                Return " AND " & strColumn & " IN (" & String.Join(", ", strList) & ")"
            End If
            DB_COM.Parameters.Add(New OracleParameter("F" & intNo, gPara基本(intNo).lngFrom))
            DB_COM.Parameters.Add(New OracleParameter("T" & intNo, gPara基本(intNo).lngTo))
            Return " AND " & strColumn & " BETWEEN :F" & intNo & " AND :T" & intNo
        End Function

    End Class

End Namespace
