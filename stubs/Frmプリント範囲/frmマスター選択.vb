'*******************************************************************************************
'* Stand-in for the common master pickers: each lists its master's codes and names under the
'* company, with a tick for each, for an item whose flag is 10 or 11.
'*******************************************************************************************
Imports clsCommDB

Namespace Frmプリント範囲

    Public Structure 店舗選択項目
        Dim intCd As Integer
        Dim strNm As String
        Dim blnTSEL As Boolean
    End Structure

    Public Structure 部門選択項目
        Dim intCd As Integer
        Dim strNm As String
        Dim blnBSEL As Boolean
    End Structure

    Public Structure 選択項目
        Dim intCd As Integer
        Dim strNm As String
        Dim blnSEL As Boolean
    End Structure

    Public MustInherit Class frmマスター選択
        Inherits Form

        Protected ReadOnly mclbList As New CheckedListBox With {.CheckOnClick = True}
        Private ReadOnly mstrTable As String
        Protected mintCount As Integer = -1

        Protected Sub New(ByVal strTable As String, ByVal strTitle As String)
            mstrTable = strTable
            Me.Text = strTitle
            Me.ClientSize = New Size(320, 400)
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            mclbList.Dock = DockStyle.Fill
            Me.Controls.Add(mclbList)
            Me.Controls.Add(btnOK)
            Me.AcceptButton = btnOK
        End Sub

        ''' <summary>
        ''' Reads the master list once, then shows it; the ticks are kept on OK.
        ''' </summary>
        Public Sub subSelect(ByVal cnn As OracleConnection, ByVal intKaisya As Integer)
            If mintCount < 0 Then
                Dim DB_COM As New OracleCommand("SELECT CD, NM FROM " & mstrTable & " WHERE KAISYA = :KAISYA ORDER BY CD", cnn)
                DB_COM.Parameters.Add(New OracleParameter("KAISYA", intKaisya))
                Using DB_READER As OracleDataReader = DB_COM.ExecuteReader()
                    Do While DB_READER.Read()
                        mclbList.Items.Add(Format(DB_READER.GetValue(0), "#####0") & " " & If(DB_READER.IsDBNull(1), "", DB_READER.GetValue(1).ToString))
                        subAdd(mclbList.Items.Count - 1, CInt(DB_READER.GetValue(0)), If(DB_READER.IsDBNull(1), "", DB_READER.GetValue(1).ToString))
                    Loop
                End Using
                mintCount = mclbList.Items.Count
            End If
            Me.ShowDialog()
            For intI As Integer = 0 To mintCount - 1
                subTick(intI, mclbList.GetItemChecked(intI))
            Next
        End Sub

        Protected MustOverride Sub subAdd(ByVal intI As Integer, ByVal intCd As Integer, ByVal strNm As String)
        Protected MustOverride Sub subTick(ByVal intI As Integer, ByVal blnOn As Boolean)
    End Class

    Public Class frm店舗選択
        Inherits frmマスター選択
        Public mintTenpo_Max As Integer
        Public mudtTENPO_SET(-1) As 店舗選択項目

        Public Sub New()
            MyBase.New("TENPO", "店舗選択")
        End Sub

        Protected Overrides Sub subAdd(ByVal intI As Integer, ByVal intCd As Integer, ByVal strNm As String)
            ReDim Preserve mudtTENPO_SET(intI)
            mudtTENPO_SET(intI).intCd = intCd
            mudtTENPO_SET(intI).strNm = strNm
            mintTenpo_Max = intI + 1
        End Sub

        Protected Overrides Sub subTick(ByVal intI As Integer, ByVal blnOn As Boolean)
            mudtTENPO_SET(intI).blnTSEL = blnOn
        End Sub
    End Class

    Public Class frm部門選択
        Inherits frmマスター選択
        Public mintBumon_Max As Integer
        Public mudtBUMON_SET(-1) As 部門選択項目

        Public Sub New()
            MyBase.New("BUMON", "部門選択")
        End Sub

        Protected Overrides Sub subAdd(ByVal intI As Integer, ByVal intCd As Integer, ByVal strNm As String)
            ReDim Preserve mudtBUMON_SET(intI)
            mudtBUMON_SET(intI).intCd = intCd
            mudtBUMON_SET(intI).strNm = strNm
            mintBumon_Max = intI + 1
        End Sub

        Protected Overrides Sub subTick(ByVal intI As Integer, ByVal blnOn As Boolean)
            mudtBUMON_SET(intI).blnBSEL = blnOn
        End Sub
    End Class

    Public Class frm仕入選択
        Inherits frmマスター選択
        Public mintSiire_Max As Integer
        Public mudtSiire_SET(-1) As 選択項目

        Public Sub New()
            MyBase.New("SIIRE", "仕入先選択")
        End Sub

        Protected Overrides Sub subAdd(ByVal intI As Integer, ByVal intCd As Integer, ByVal strNm As String)
            ReDim Preserve mudtSiire_SET(intI)
            mudtSiire_SET(intI).intCd = intCd
            mudtSiire_SET(intI).strNm = strNm
            mintSiire_Max = intI + 1
        End Sub

        Protected Overrides Sub subTick(ByVal intI As Integer, ByVal blnOn As Boolean)
            mudtSiire_SET(intI).blnSEL = blnOn
        End Sub
    End Class

    Public Class frmメーカー選択
        Inherits frmマスター選択
        Public mintmaker_Max As Integer
        Public mudtmaker_SET(-1) As 選択項目

        Public Sub New()
            MyBase.New("MAKER", "メーカー選択")
        End Sub

        Protected Overrides Sub subAdd(ByVal intI As Integer, ByVal intCd As Integer, ByVal strNm As String)
            ReDim Preserve mudtmaker_SET(intI)
            mudtmaker_SET(intI).intCd = intCd
            mudtmaker_SET(intI).strNm = strNm
            mintmaker_Max = intI + 1
        End Sub

        Protected Overrides Sub subTick(ByVal intI As Integer, ByVal blnOn As Boolean)
            mudtmaker_SET(intI).blnSEL = blnOn
        End Sub
    End Class

End Namespace
