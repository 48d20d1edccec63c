'*******************************************************************************************
'* Stand-in for the common input dialog Frmプリント範囲. It lays out the conditions from the
'* screen definition that the program hands it (items, check box and radio groups), checks
'* the input, and raises Frmプリント範囲_Out(key) for each function key that is switched on.
'*******************************************************************************************
Imports clsCommDB

Namespace Frmプリント範囲

    Public Class mFrmプリント範囲
        Inherits Form

        ''' <summary>
        ''' One condition item of the screen definition.
        ''' </summary>
        Public Structure 項目
            Dim mstrName As String
            Dim mintFlag As Integer
            Dim mintKey As Integer
            Dim mintPosX As Integer
            Dim mintPosY As Integer
            Dim mintIndex As Integer
            Dim mintTabStop As Integer
            Dim mintHome As Integer
            Dim mintOrder As Integer
            Dim mintNoteFlag As Integer
            Dim mstrNoteContents As String
            Dim mintToTxtFlag As Integer
            Dim mstrInitFrom As String
            Dim mstrInitTo As String
            Dim mlngInitFrom As Long
            Dim mlngInitTo As Long
            Dim mintNnsMaxByte As Integer
            Dim mintCopyFlag As Integer
            Dim mstrMemo1 As String
            Dim mstrMemo2 As String
        End Structure

        ''' <summary>
        ''' One check box or radio group: the group box, then eight entries.
        ''' </summary>
        Public Structure チェックボックス項目
            Dim mintFlag As Integer
            Dim mstrGbxNm As String
            Dim mintLocationX As Integer
            Dim mintLocationY As Integer
            Dim mintSizeWidth As Integer
            Dim mintSizeHeight As Integer
            Dim mblnchkNm1Flag As Boolean
            Dim mintchkNm1_X As Integer
            Dim mintchkNm1_Y As Integer
            Dim mstrchkNm1 As String
            Dim mblnchkNm1_Chk As Boolean
            Dim mblnchkNm2Flag As Boolean
            Dim mintchkNm2_X As Integer
            Dim mintchkNm2_Y As Integer
            Dim mstrchkNm2 As String
            Dim mblnchkNm2_Chk As Boolean
            Dim mblnchkNm3Flag As Boolean
            Dim mintchkNm3_X As Integer
            Dim mintchkNm3_Y As Integer
            Dim mstrchkNm3 As String
            Dim mblnchkNm3_Chk As Boolean
            Dim mblnchkNm4Flag As Boolean
            Dim mintchkNm4_X As Integer
            Dim mintchkNm4_Y As Integer
            Dim mstrchkNm4 As String
            Dim mblnchkNm4_Chk As Boolean
            Dim mblnchkNm5Flag As Boolean
            Dim mintchkNm5_X As Integer
            Dim mintchkNm5_Y As Integer
            Dim mstrchkNm5 As String
            Dim mblnchkNm5_Chk As Boolean
            Dim mblnchkNm6Flag As Boolean
            Dim mintchkNm6_X As Integer
            Dim mintchkNm6_Y As Integer
            Dim mstrchkNm6 As String
            Dim mblnchkNm6_Chk As Boolean
            Dim mblnchkNm7Flag As Boolean
            Dim mintchkNm7_X As Integer
            Dim mintchkNm7_Y As Integer
            Dim mstrchkNm7 As String
            Dim mblnchkNm7_Chk As Boolean
            Dim mblnchkNm8Flag As Boolean
            Dim mintchkNm8_X As Integer
            Dim mintchkNm8_Y As Integer
            Dim mstrchkNm8 As String
            Dim mblnchkNm8_Chk As Boolean
        End Structure

        Public Structure Command項目
            Dim mstrConnand As String
        End Structure

        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        Public Event Frmプリント範囲_ShownGo()

        Public mcnnMate As OracleConnection
        Public gobjCommDB As mclsCommDB
        Public mstr画面定義_File As String

        Public gudtCommandData() As Command項目
        Public gudtチェックボックス項目Data() As チェックボックス項目
        Public gudtラジオボックス項目Data() As チェックボックス項目
        Public gudt項目Data() As 項目

        Public CntHP As New cntHeadPanel
        Public WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel

        Public mblnChk_Cancel As Boolean
        Public mblnERR_On As Boolean
        Public glngIni担当者 As Long

        Public txt店舗From As New NNsTextBox.NnsTextBox
        Public txt店舗To As New NNsTextBox.NnsTextBox
        Public txt日付From As New NNsTextBox.NnsTextBox
        Public txt日付To As New NNsTextBox.NnsTextBox
        Public txt分類From As New NNsTextBox.NnsTextBox
        Public txt分類To As New NNsTextBox.NnsTextBox
        Public txt部門From As New NNsTextBox.NnsTextBox
        Public txt部門To As New NNsTextBox.NnsTextBox
        Public txt仕入先From As New NNsTextBox.NnsTextBox
        Public txt仕入先To As New NNsTextBox.NnsTextBox
        Public txtメーカーFrom As New NNsTextBox.NnsTextBox
        Public txtメーカーTo As New NNsTextBox.NnsTextBox
        Public txt品番From As New NNsTextBox.NnsTextBox
        Public txt品番to As New NNsTextBox.NnsTextBox

        Public gFrm店舗選択 As New frm店舗選択
        Public gFrm部門選択 As New frm部門選択
        Public gFrm仕入選択 As New frm仕入選択
        Public gFrmメーカー選択 As New frmメーカー選択

        Private Const C_日付 As Integer = 3
        Private Const C_品番 As Integer = 16
        ''' <summary>
        ''' The items that have boxes, in the order of the check.
        ''' </summary>
        Private ReadOnly mintItem() As Integer = {1, 3, 5, 6, 7, 8, 16}
        Private ReadOnly mtxtFrom(16) As NNsTextBox.NnsTextBox
        Private ReadOnly mtxtTo(16) As NNsTextBox.NnsTextBox
        Private ReadOnly mlbl範囲(16) As Label
        Private ReadOnly mfrm選択(16) As frmマスター選択

        Private ReadOnly mblnFkey(24) As Boolean
        Private ReadOnly mchk(2, 8) As CheckBox
        Private ReadOnly mrbn(3, 8) As RadioButton

        Public Sub New()
            Me.ClientSize = New Size(1010, 680)
            Me.KeyPreview = True
            Me.StartPosition = FormStartPosition.CenterScreen
            CntHP.Dock = DockStyle.Top
            CntFP.Dock = DockStyle.Bottom
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)

            mtxtFrom(1) = txt店舗From : mtxtTo(1) = txt店舗To
            mtxtFrom(3) = txt日付From : mtxtTo(3) = txt日付To
            mtxtFrom(5) = txt分類From : mtxtTo(5) = txt分類To
            mtxtFrom(6) = txt部門From : mtxtTo(6) = txt部門To
            mtxtFrom(7) = txt仕入先From : mtxtTo(7) = txt仕入先To
            mtxtFrom(8) = txtメーカーFrom : mtxtTo(8) = txtメーカーTo
            mtxtFrom(16) = txt品番From : mtxtTo(16) = txt品番to
            mfrm選択(1) = gFrm店舗選択
            mfrm選択(6) = gFrm部門選択
            mfrm選択(7) = gFrm仕入選択
            mfrm選択(8) = gFrmメーカー選択
            For Each intI As Integer In mintItem
                For Each txt As NNsTextBox.NnsTextBox In New NNsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    txt.Visible = False
                    AddHandler txt.Leave, Sub() fnc入力チェック()
                    Me.Controls.Add(txt)
                Next
                mlbl範囲(intI) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
                Me.Controls.Add(mlbl範囲(intI))
            Next

            For intG As Integer = 1 To 3
                For intN As Integer = 1 To 8
                    If intG <= 2 Then mchk(intG, intN) = New CheckBox With {.Name = "chk" & intG & "_" & intN, .AutoSize = True}
                    mrbn(intG, intN) = New RadioButton With {.Name = "rbn" & intG & "_" & intN, .AutoSize = True}
                Next
            Next
        End Sub

        Public ReadOnly Property chk1_1() As CheckBox
            Get
                Return mchk(1, 1)
            End Get
        End Property

        Public ReadOnly Property chk1_2() As CheckBox
            Get
                Return mchk(1, 2)
            End Get
        End Property

        Public ReadOnly Property rbn1_2() As RadioButton
            Get
                Return mrbn(1, 2)
            End Get
        End Property

        ''' <summary>
        ''' Switches function key intKey on or off; subFkey_Function applies it to the buttons.
        ''' </summary>
        Public Property Fkey(ByVal intKey As Integer) As Boolean
            Get
                Return mblnFkey(intKey)
            End Get
            Set(ByVal value As Boolean)
                mblnFkey(intKey) = value
            End Set
        End Property

        Public Sub subFkey_Function()
            For intKey As Integer = 1 To 24
                CntFP.subFP_Enable(intKey, mblnFkey(intKey))
            Next
        End Sub

        '---------------------------------------------------------------------------------------
        '//画面レイアウト（画面定義から）
        '---------------------------------------------------------------------------------------
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            glngIni担当者 = CLng(Val(gobjCommDB.Xml初期設定.Xml担当者))

            For Each intI As Integer In mintItem
                Dim udt As 項目 = gudt項目Data(intI)
                Dim frm As frmマスター選択 = If(udt.mintFlag = 10 Or udt.mintFlag = 11, mfrm選択(intI), Nothing)
                If udt.mintFlag = 1 OrElse frm IsNot Nothing Then
                    Me.Controls.Add(New Label With {.Text = udt.mstrName.Trim, .Location = New Point(udt.mintPosX, udt.mintPosY + 3), .AutoSize = True})
                End If
                If udt.mintFlag = 1 Then
                    subItem_Layout(intI)
                ElseIf frm IsNot Nothing Then
                    Dim btn As New Button With {.Text = "選択...", .Location = New Point(udt.mintPosX + 130, udt.mintPosY - 3), .TabIndex = udt.mintIndex * 2}
                    AddHandler btn.Click, Sub() frm.subSelect(mcnnMate, CInt(gobjCommDB.Xml初期設定.Xml会社))
                    Me.Controls.Add(btn)
                End If
            Next

            If CInt(gobjCommDB.Xml初期設定.Xml処理店舗) <> 99999 Then
                txt店舗From.Text = CStr(CInt(gobjCommDB.Xml初期設定.Xml処理店舗))
                txt店舗From.Enabled = False
            End If

            For intG As Integer = 1 To 2
                Dim intGroup As Integer = intG
                subGroup_Layout(gudtチェックボックス項目Data(intG), Function(intN As Integer) mchk(intGroup, intN))
            Next
            For intG As Integer = 1 To 3
                Dim intGroup As Integer = intG
                subGroup_Layout(gudtラジオボックス項目Data(intG), Function(intN As Integer) mrbn(intGroup, intN))
            Next

            MyBase.OnLoad(e)
        End Sub

        Private Sub subItem_Layout(ByVal intI As Integer)
            With gudt項目Data(intI)
                For Each txt As NNsTextBox.NnsTextBox In New NNsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    txt.mintMaxByte = .mintNnsMaxByte
                    txt.Width = Math.Max(60, .mintNnsMaxByte * 10 + 10)
                Next
                mtxtFrom(intI).Location = New Point(.mintPosX + 130, .mintPosY)
                mtxtTo(intI).Location = New Point(mtxtFrom(intI).Right + 30, .mintPosY)
                mtxtFrom(intI).TabIndex = .mintIndex * 2
                mtxtTo(intI).TabIndex = .mintIndex * 2 + 1
                mtxtFrom(intI).Visible = True
                mlbl範囲(intI).Location = New Point(mtxtFrom(intI).Right + 8, mtxtFrom(intI).Top + 3)

                If intI = C_品番 Then
                    mtxtFrom(intI).Text = .mstrInitFrom.Trim
                    mtxtTo(intI).Text = .mstrInitTo.Trim
                ElseIf intI = C_日付 Then
                    mtxtFrom(intI).Text = Format(gobjCommDB.mintSYSDATE, "0000/00/00")
                    mtxtTo(intI).Text = mtxtFrom(intI).Text
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
            End With
        End Sub

        ''' <summary>
        ''' One group box with its entries, where the group's flag is 1 and the entry's flag is set.
        ''' </summary>
        Private Sub subGroup_Layout(ByVal udtData As チェックボックス項目, ByVal fncControl As Func(Of Integer, Control))
            If udtData.mintFlag <> 1 Then Exit Sub
            Dim gbx As New GroupBox With {.Text = udtData.mstrGbxNm.Trim,
                                          .Bounds = New Rectangle(udtData.mintLocationX, udtData.mintLocationY, udtData.mintSizeWidth, udtData.mintSizeHeight)}
            For intN As Integer = 1 To 8
                If CBool(fncField(udtData, "mblnchkNm" & intN & "Flag")) Then
                    Dim ctl As Object = fncControl(intN)
                    ctl.Text = fncField(udtData, "mstrchkNm" & intN)
                    ctl.Location = New Point(CInt(fncField(udtData, "mintchkNm" & intN & "_X")), CInt(fncField(udtData, "mintchkNm" & intN & "_Y")) - 4)
                    ctl.Checked = CBool(fncField(udtData, "mblnchkNm" & intN & "_Chk"))
                    gbx.Controls.Add(ctl)
                End If
            Next
            Me.Controls.Add(gbx)
        End Sub

        Private Shared Function fncField(ByVal udtData As チェックボックス項目, ByVal strName As String) As Object
            Return GetType(チェックボックス項目).GetField(strName).GetValue(udtData)
        End Function

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            RaiseEvent Frmプリント範囲_ShownGo()
            '//ShownGo の変更（mintToTxtFlag）を反映し、タブ順で最初の入力できる項目へ
            subTo_Disp()
            Dim txtFirst As NNsTextBox.NnsTextBox = mintItem.SelectMany(Function(intI As Integer) {mtxtFrom(intI), mtxtTo(intI)}) _
                .Where(Function(txt) txt.Visible AndAlso txt.Enabled).OrderBy(Function(txt) txt.TabIndex).FirstOrDefault
            If txtFirst IsNot Nothing Then txtFirst.Focus()
        End Sub

        ''' <summary>
        ''' Each laid-out item's To box, with its ～, shows where its mintToTxtFlag is 1.
        ''' </summary>
        Private Sub subTo_Disp()
            For Each intI As Integer In mintItem
                If gudt項目Data(intI).mintFlag = 1 Then
                    mtxtTo(intI).Visible = (gudt項目Data(intI).mintToTxtFlag = 1)
                    mlbl範囲(intI).Visible = mtxtTo(intI).Visible
                End If
            Next
        End Sub

        '---------------------------------------------------------------------------------------
        '//入力チェック：誤りのある間 mblnERR_On を立て、項目の Memo1 を表示
        '---------------------------------------------------------------------------------------
        Private Function fnc入力チェック() As Boolean
            For Each intI As Integer In mintItem
                If gudt項目Data(intI).mintFlag = 1 AndAlso Not fnc項目チェック(intI) Then
                    mblnERR_On = True
                    CntFP.mcntFPstrMsg = gudt項目Data(intI).mstrMemo1.Trim
                    CntFP.cntsubFP_Disp(5)
                    Return False
                End If
            Next
            If mblnERR_On Then
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
            End If
            mblnERR_On = False
            Return True
        End Function

        Private Function fnc項目チェック(ByVal intI As Integer) As Boolean
            Dim blnTo As Boolean = (gudt項目Data(intI).mintToTxtFlag = 1)
            Dim strText() As String = If(blnTo, New String() {mtxtFrom(intI).Text.Trim, mtxtTo(intI).Text.Trim}, New String() {mtxtFrom(intI).Text.Trim})
            Dim lngValue(1) As Long

            If intI = C_品番 Then
                Return Not (blnTo AndAlso String.CompareOrdinal(strText(0), strText(1)) > 0)
            End If
            For intJ As Integer = 0 To strText.Length - 1
                If intI = C_日付 Then
                    Dim dtm As DateTime
                    If Not DateTime.TryParseExact(strText(intJ), New String() {"yyyy/MM/dd", "yyyyMMdd"}, Nothing, Globalization.DateTimeStyles.None, dtm) Then Return False
                    strText(intJ) = strText(intJ).Replace("/", "")
                End If
                If Not Long.TryParse(strText(intJ), lngValue(intJ)) Then Return False
                If lngValue(intJ) < gudt項目Data(intI).mlngInitFrom OrElse lngValue(intJ) > gudt項目Data(intI).mlngInitTo Then Return False
            Next
            Return Not (blnTo AndAlso lngValue(0) > lngValue(1))
        End Function

        '---------------------------------------------------------------------------------------
        '//ファンクションキー（F1～F12:1～12、Shift+F1～F12:13～24）
        '---------------------------------------------------------------------------------------
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                subFkey_Out(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            End If
            MyBase.OnKeyDown(e)
        End Sub

        Private Sub CntFP_FkeyClick(ByVal intKey As Integer) Handles CntFP.FkeyClick
            subFkey_Out(intKey)
        End Sub

        ''' <summary>
        ''' A press of an enabled key: the input check, then key 13 asks for the operator, then
        ''' the key goes to the program.
        ''' </summary>
        Private Sub subFkey_Out(ByVal intKey As Integer)
            If Not mblnFkey(intKey) Then Exit Sub
            fnc入力チェック()
            If intKey = 13 Then
                Dim lngCd As Long
                If Long.TryParse(InputBox("担当者コードを入力してください。", "担当者", Format(glngIni担当者, "00000")).Trim, lngCd) AndAlso lngCd >= 0 Then
                    glngIni担当者 = lngCd
                    CntHP.mcntHP_NAME(8) = Format(lngCd, "00000")
                    CntHP.mcntHP_Disp()
                End If
            End If
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

    End Class

End Namespace
