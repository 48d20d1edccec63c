Imports MT2491

''' <summary>
''' The input dialog: built from the default definition, its input check, its keys and the
''' store picker.
''' </summary>
Public Class DialogTest

    ''' <summary>
    ''' xUnit makes a new instance for each test, so subStart runs before every test.
    ''' </summary>
    Public Sub New()
        subStart()
    End Sub

    <Fact>
    Public Sub Start_BuildsTheDialogFromTheDefaultDefinition_AndF1ClosesIt()
        ' The date box is expected to hold today as yyyy/MM/dd, since the expected text is built
        ' from Now. ☑ stands on both check boxes and ◉ on the first radio button only.
        Assert.Equal(New String() {"txt店舗From=0", "txt店舗To=99999", "txt日付From=" & Now.ToString("yyyy/MM/dd"), "txt分類From=0", "txt分類To=9999",
                                   "txt部門From=0", "txt部門To=9999", "txt仕入先From=0", "txt仕入先To=999999", "txtメーカーFrom=0", "txtメーカーTo=999999999",
                                   "txt品番From=", "txt品番to=zzzzzzzzzzzzzzz",
                                   "chk1_1=個別店舗☑", "chk1_2=店舗合計☑", "rbn1_1=出力しない◉", "rbn1_2=出力する"}, gstrShown)
        Assert.True(gblnClosedByF1)
    End Sub

    <Fact>
    Public Sub InputCheck_RefusesAWrongEntryWithItsMessage_AndF5AnswersMessage17()
        ' Each pair is a box and a wrong entry: a non-numeric, an empty and a negative store, a
        ' 部門From of 20 above the To of 10 set below, a date that does not exist, and a 品番From of B
        ' after the To of A.
        Dim strCase(,) As String = {{"txt店舗From", "1x"}, {"txt店舗From", ""}, {"txt店舗From", "-1"}, {"txt部門From", "20"},
                                    {"txt日付From", "2026/02/30"}, {"txt品番From", "B"}}
        Dim strMemo() As String = {"店舗を設定してください。　０－９９９９９", "店舗を設定してください。　０－９９９９９", "店舗を設定してください。　０－９９９９９",
                                   "部門を設定してください。　０－９９９９", "基準日付を設定してください。", "品番を設定してください。"}
        For intI As Integer = 0 To strCase.GetUpperBound(0)
            ' GetField with no binding flags finds only public fields, so each named box must be a
            ' public field of the form.
            Dim txt As TextBox = CType(gFrmプリント範囲.GetType().GetField(strCase(intI, 0)).GetValue(gFrmプリント範囲), TextBox)
            Dim strKeep As String = txt.Text
            gFrmプリント範囲.txt部門To.Text = "10"
            gFrmプリント範囲.txt品番to.Text = "A"
            txt.Text = strCase(intI, 1)
            subLeave(txt)
            Assert.True(gFrmプリント範囲.mblnERR_On, strCase(intI, 0))
            Assert.Equal(strMemo(intI), fncMessage())
            ' Putting the box back keeps one case's wrong entry from failing the next case.
            txt.Text = strKeep
        Next

        gFrmプリント範囲.txt店舗From.Text = "x"
        ' F5 with the store box at x is expected to give the general error message.
        subKey(Keys.F5)
        Assert.Equal("入力内容に誤りがあります。", fncMessage())

        gFrmプリント範囲.txt店舗From.Text = "0"
        gFrmプリント範囲.txt部門To.Text = "9999"
        gFrmプリント範囲.txt品番to.Text = "zzzzzzzzzzzzzzz"
        subLeave(gFrmプリント範囲.txt品番to)
        Assert.False(gFrmプリント範囲.mblnERR_On)

        gFrmプリント範囲.chk1_1.Checked = False
        gFrmプリント範囲.chk1_2.Checked = False
        ' All entries are valid here, so the message comes from neither 個別店舗 nor 店舗合計 being
        ' ticked. Both are ticked again for later tests.
        subKey(Keys.F5)
        Assert.Equal("入力内容に誤りがあります。", fncMessage())
        gFrmプリント範囲.chk1_1.Checked = True
        gFrmプリント範囲.chk1_2.Checked = True
    End Sub

    <Fact>
    Public Sub StorePicker_TicksReachTheAggregationsStoreList()
        ' Flag 10 for item 1 holds only in this test, and Finally puts 1 back.
        gudt項目Data(1).mintFlag = 10
        Try
            ' ShowDialog blocks until the form closes, so the actions are registered before it.
            ' The inner registration is made before the 選択... button opens the picker.
            subWhenShown(Function() gFrmプリント範囲, Sub()
                                              subWhenShown(Function() gFrmプリント範囲.gFrm店舗選択, Sub()
                                                                                      ' Ticking the item at index 1 is expected to give
                                                                                      ' store 2 in mudtTENPO_SET, with mintTENPO_Free_MAX
                                                                                      ' at 1.
                                                                                      gFrmプリント範囲.gFrm店舗選択.Controls.OfType(Of CheckedListBox).First.SetItemChecked(1, True)
                                                                                      gFrmプリント範囲.gFrm店舗選択.AcceptButton.PerformClick()
                                                                                  End Sub)
                                              gFrmプリント範囲.Controls.OfType(Of Button).Last(Function(btn) btn.Text = "選択...").PerformClick()
                                              fncCall("sub集計明細_共通項目作成")
                                              gFrmプリント範囲.Close()
                                          End Sub)
            gFrmプリント範囲.ShowDialog()

            With gFrm集計明細
                ' And evaluates both sides, so the where flag of gPara基本(3) and mblnTenpoFree must
                ' both be true.
                Assert.True(.gPara基本(3).blnWhereFlag And .mblnTenpoFree)
                Assert.Equal(1, .mintTENPO_Free_MAX)
                Assert.Equal({2}, .mudtTENPO_SET)
            End With
        Finally
            gudt項目Data(1).mintFlag = 1
        End Try
    End Sub

    <Fact>
    Public Sub ProcessingStore_HidesTheStoreToBox_AndStartsInTheBaseDate()
        ' Because this starts at True, the assert below fails if the shown action never runs.
        Dim blnToShown As Boolean = True
        Dim int範囲 As Integer
        Dim blnDateFocused As Boolean
        Dim intSelected As Integer
        gintIni処理店舗 = 11
        gobjCommDB.Xml初期設定.Xml処理店舗 = "11"
        Try
            subWhenShown(Function() gFrmプリント範囲, Sub()
                                              blnToShown = gFrmプリント範囲.txt店舗To.Visible
                                              int範囲 = gFrmプリント範囲.Controls.OfType(Of Label).Count(Function(lbl) lbl.Visible AndAlso lbl.Text = "～")
                                              blnDateFocused = gFrmプリント範囲.txt日付From.Focused
                                              intSelected = gFrmプリント範囲.txt日付From.SelectionLength
                                              gFrmプリント範囲.Close()
                                          End Sub)
            gFrmプリント範囲.ShowDialog()

            Assert.False(blnToShown)
            ' Six ranges have a From and a To: 店舗, 分類, 部門, 仕入先, メーカー and 品番. With the store To
            ' hidden, 5 separators stay visible.
            Assert.Equal(5, int範囲)
            Assert.True(blnDateFocused)
            ' Any yyyy/MM/dd date is 10 characters long, so the whole date text is expected to be
            ' selected.
            Assert.Equal(Len("2026/12/16"), intSelected)
        Finally
            ' These go back to the values the first test expects, 99999 and a store From of 0, so
            ' later tests start from the default definition.
            gintIni処理店舗 = 99999
            gobjCommDB.Xml初期設定.Xml処理店舗 = "99999"
            gudt項目Data(1).mintToTxtFlag = 1
            gFrmプリント範囲.txt店舗From.Enabled = True
            gFrmプリント範囲.txt店舗From.Text = "0"
        End Try
    End Sub

    ''' <summary>
    ''' Leaves a box, as the cursor does.
    ''' </summary>
    Private Sub subLeave(ByVal txt As TextBox)
        ' Control.OnLeave is protected, so reflection calls it; it raises the box's Leave handlers
        ' without moving focus.
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(txt, New Object() {EventArgs.Empty})
    End Sub

    Private Function fncMessage() As String
        ' Every message check compares against mcntFPstrMsg on the form's CntFP.
        Return gFrmプリント範囲.CntFP.mcntFPstrMsg
    End Function

End Class
