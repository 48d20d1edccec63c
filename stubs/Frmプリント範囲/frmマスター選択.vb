'*******************************************************************************************
'* Stand-in for the common master pickers: each lists its master's codes and names under the
'* company, with a tick for each, for an item whose flag is 10 or 11.
'*******************************************************************************************
Namespace Frmプリント範囲

    Public Structure 店舗選択項目
        Dim intCd As Integer
        Dim blnTSEL As Boolean
    End Structure

    Public Structure 部門選択項目
        Dim intCd As Integer
        Dim blnBSEL As Boolean
    End Structure

    Public Structure 選択項目
        Dim intCd As Integer
        Dim blnSEL As Boolean
    End Structure

    Public MustInherit Class frmマスター選択
        Inherits Form

        Private ReadOnly mclbList As New CheckedListBox With {.CheckOnClick = True}
        Private ReadOnly mstrTable As String
        Private mintCd() As Integer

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
            If mintCd Is Nothing Then
                Dim lstCd As New List(Of Integer)
                Dim DB_COM As New OracleCommand("SELECT CD, NM FROM " & mstrTable & " WHERE KAISYA = :KAISYA ORDER BY CD", cnn)
                DB_COM.Parameters.Add(New OracleParameter("KAISYA", intKaisya))
                Using DB_READER As OracleDataReader = DB_COM.ExecuteReader()
                    Do While DB_READER.Read()
                        lstCd.Add(CInt(DB_READER.GetValue(0)))
                        mclbList.Items.Add(Format(DB_READER.GetValue(0), "#####0") & " " & If(DB_READER.IsDBNull(1), "", DB_READER.GetValue(1).ToString))
                    Loop
                End Using
                mintCd = lstCd.ToArray
            End If
            Me.ShowDialog()
            subSet(mintCd, Enumerable.Range(0, mintCd.Length).Select(Function(intI) mclbList.GetItemChecked(intI)).ToArray)
        End Sub

        ''' <summary>
        ''' Keeps the codes and their ticks in the picker's own list.
        ''' </summary>
        Protected MustOverride Sub subSet(ByVal intCd() As Integer, ByVal blnSel() As Boolean)
    End Class

    Public Class frm店舗選択
        Inherits frmマスター選択
        Public mintTenpo_Max As Integer
        Public mudtTENPO_SET(-1) As 店舗選択項目

        Public Sub New()
            MyBase.New("TENPO", "店舗選択")
        End Sub

        Protected Overrides Sub subSet(ByVal intCd() As Integer, ByVal blnSel() As Boolean)
            mintTenpo_Max = intCd.Length
            mudtTENPO_SET = intCd.Select(Function(intC, intI) New 店舗選択項目 With {.intCd = intC, .blnTSEL = blnSel(intI)}).ToArray
        End Sub
    End Class

    Public Class frm部門選択
        Inherits frmマスター選択
        Public mintBumon_Max As Integer
        Public mudtBUMON_SET(-1) As 部門選択項目

        Public Sub New()
            MyBase.New("BUMON", "部門選択")
        End Sub

        Protected Overrides Sub subSet(ByVal intCd() As Integer, ByVal blnSel() As Boolean)
            mintBumon_Max = intCd.Length
            mudtBUMON_SET = intCd.Select(Function(intC, intI) New 部門選択項目 With {.intCd = intC, .blnBSEL = blnSel(intI)}).ToArray
        End Sub
    End Class

    Public Class frm仕入選択
        Inherits frmマスター選択
        Public mintSiire_Max As Integer
        Public mudtSiire_SET(-1) As 選択項目

        Public Sub New()
            MyBase.New("SIIRE", "仕入先選択")
        End Sub

        Protected Overrides Sub subSet(ByVal intCd() As Integer, ByVal blnSel() As Boolean)
            mintSiire_Max = intCd.Length
            mudtSiire_SET = intCd.Select(Function(intC, intI) New 選択項目 With {.intCd = intC, .blnSEL = blnSel(intI)}).ToArray
        End Sub
    End Class

    Public Class frmメーカー選択
        Inherits frmマスター選択
        Public mintmaker_Max As Integer
        Public mudtmaker_SET(-1) As 選択項目

        Public Sub New()
            MyBase.New("MAKER", "メーカー選択")
        End Sub

        Protected Overrides Sub subSet(ByVal intCd() As Integer, ByVal blnSel() As Boolean)
            mintmaker_Max = intCd.Length
            mudtmaker_SET = intCd.Select(Function(intC, intI) New 選択項目 With {.intCd = intC, .blnSEL = blnSel(intI)}).ToArray
        End Sub
    End Class

End Namespace
