Imports System.Reflection
Imports MT2491

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for all tests, as mFrmMT2491 itself starts: Load, then Shown, which
''' opens the input dialog; a timer notes the dialog as shown and presses F1 to close it.
''' The database is seeded by the tests.
''' </summary>
Friend Module modTest

    Friend Const C_SEED As String =
        "DELETE FROM TENPO; DELETE FROM BUNRI; DELETE FROM BUMON; DELETE FROM SIIRE; DELETE FROM MAKER; DELETE FROM HINBAN;" &
        "DELETE FROM SYOHN; DELETE FROM SNAME; DELETE FROM SYSTM; DELETE FROM ZAIKO;" &
        "INSERT INTO TENPO VALUES (1,1,'渋谷店'),(1,2,'新宿店');" &
        "INSERT INTO BUNRI VALUES (1,10,'衣料'),(1,20,'雑貨');" &
        "INSERT INTO BUMON VALUES (1,100,'紳士',10,1),(1,200,'婦人',20,2);" &
        "INSERT INTO SIIRE VALUES (1,500,'東京商事'),(1,600,'大阪商事');" &
        "INSERT INTO MAKER VALUES (1,900,'メーカーＡ'),(1,901,'メーカーＢ');" &
        "INSERT INTO HINBAN VALUES (1,900,'A001','ポロシャツ'),(1,900,'B002','ジャケット');" &
        "INSERT INTO SNAME VALUES (1,8,1,'白',NULL,NULL),(1,8,2,'黒',NULL,NULL),(1,6,1,'S',NULL,NULL),(1,6,2,'M',NULL,NULL),(1,6,3,'L',NULL,NULL)," &
        " (1,999,130,NULL,'Ｓ',NULL),(1,999,131,NULL,'1',NULL),(1,999,132,NULL,'Ｍ',NULL),(1,999,133,NULL,'2',NULL),(1,999,134,NULL,'Ｌ',NULL),(1,999,135,NULL,'3',NULL)," &
        " (1,999,136,NULL,'ＬＬ',NULL),(1,999,137,NULL,'4',NULL),(1,999,138,NULL,'3L',NULL),(1,999,139,NULL,'5',NULL),(1,999,140,NULL,'F',NULL),(1,999,141,NULL,'6',NULL);" &
        "INSERT INTO SYSTM VALUES (1,3,31);" &
        "INSERT INTO SYOHN VALUES (1,1,'A001',1,'白',1,'S',3000,100,500,900),(1,1,'A001',1,'白',2,'M',3200,100,500,900),(1,1,'A001',2,'黒',2,'M',3500,100,500,900)," &
        " (1,1,'B002',1,'白',3,'L',9000,200,600,900),(1,1,'C003',1,'白',4,'LL',1000,100,500,901),(1,2,'A001',1,'白',1,'S',3000,100,500,900);" &
        "INSERT INTO ZAIKO VALUES (1,1,20261201,1,'A001',1,'白',1,'S',100,500,900,10,30000,20000)," &
        " (1,1,20261202,7,'A001',1,'白',2,'M',100,500,900,4,12800,8000)," &
        " (1,1,20261203,11,'A001',1,'白',1,'S',100,500,900,3,9000,6000)," &
        " (1,1,20261203,1,'A001',2,'黒',2,'M',100,500,900,5,17500,10000)," &
        " (1,1,20261220,1,'A001',2,'黒',2,'M',100,500,900,50,175000,100000)," &
        " (1,1,20261205,1,'B002',1,'白',3,'L',200,600,900,2,18000,12000)," &
        " (1,1,20261206,11,'B002',1,'白',3,'L',200,600,900,2,18000,12000)," &
        " (1,2,20261201,1,'A001',1,'白',1,'S',100,500,900,6,18000,12000);"

    Friend gfrmMain As mFrmMT2491
    ''' <summary>
    ''' What the dialog showed while it was open at the start: "name=text" for each visible
    ''' text box, check box and radio button.
    ''' </summary>
    Friend gstrShown As New List(Of String)
    Friend gblnClosedByF1 As Boolean

    ''' <summary>
    ''' Starts the program once, then sets the dialog's conditions to the seed's: base date
    ''' 2026/12/16, both store boxes ticked, zero stock left out.
    ''' </summary>
    Friend Sub subStart()
        subStart_Once()
        gFrmプリント範囲.txt日付From.Text = "2026/12/16"
        gFrmプリント範囲.chk1_1.Checked = True
        gFrmプリント範囲.chk1_2.Checked = True
        gFrmプリント範囲.rbn1_2.Checked = False
    End Sub

    Private Sub subStart_Once()
        If gfrmMain IsNot Nothing Then Exit Sub
        subExec(C_SEED)
        gfrmMain = New mFrmMT2491
        fncCall("mFrmMT2491_Load", Nothing, EventArgs.Empty)
        subWhenShown(Function() gFrmプリント範囲, Sub()
                                          subNote()
                                          subKey(Keys.F1)
                                      End Sub)
        fncCall("FrmMT2491_Shown", Nothing, EventArgs.Empty)
        gblnClosedByF1 = Not gFrmプリント範囲.Visible
    End Sub

    Private Sub subNote()
        For Each fld As FieldInfo In gFrmプリント範囲.GetType().GetFields().Where(Function(f) GetType(TextBox).IsAssignableFrom(f.FieldType))
            Dim txt As TextBox = CType(fld.GetValue(gFrmプリント範囲), TextBox)
            If txt.Visible Then gstrShown.Add(fld.Name & "=" & txt.Text)
        Next
        For Each chk As CheckBox In gFrmプリント範囲.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of CheckBox))
            gstrShown.Add(chk.Name & "=" & chk.Text & If(chk.Checked, "☑", ""))
        Next
        For Each rbn As RadioButton In gFrmプリント範囲.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of RadioButton))
            gstrShown.Add(rbn.Name & "=" & rbn.Text & If(rbn.Checked, "◉", ""))
        Next
    End Sub

    ''' <summary>
    ''' Runs subDo once the form that fncForm gives is on the screen, from a timer of the same
    ''' thread, so that a modal form can be worked while it is open.
    ''' </summary>
    Friend Sub subWhenShown(ByVal fncForm As Func(Of Form), ByVal subDo As Action)
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = fncForm()
                                 If frm Is Nothing OrElse Not frm.Visible Then Exit Sub
                                 tmr.Stop()
                                 subDo()
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Presses a key on the input dialog, as the keyboard does.
    ''' </summary>
    Friend Sub subKey(ByVal keyData As Keys)
        GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(gFrmプリント範囲, New Object() {New KeyEventArgs(keyData)})
    End Sub

    ''' <summary>
    ''' Calls one of mFrmMT2491's own methods.
    ''' </summary>
    Friend Function fncCall(ByVal strName As String, ByVal ParamArray objArgs() As Object) As Object
        Return GetType(mFrmMT2491).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(gfrmMain, objArgs)
    End Function

    ''' <summary>
    ''' Runs SQL on a connection of its own, to the database of the program's settings file.
    ''' </summary>
    Friend Sub subExec(ByVal strSQL As String)
        Dim objCommDB As New clsCommDB.mclsCommDB With {.mstrPATH = Application.StartupPath}
        objCommDB.pfc共通開始(Nothing)
        Using cnn As New Npgsql.NpgsqlConnection(objCommDB.Xml初期設定.Xmlオラクル), cmd As New Npgsql.NpgsqlCommand(strSQL, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
