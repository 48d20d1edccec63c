'*******************************************************************************************
'* Stand-in for the in-house common library clsCommDB: settings file, database connection,
'* system date, messages, log and the common CSV save dialog and writer.
'*******************************************************************************************
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Namespace clsCommDB

    ''' <summary>
    ''' One string per setting, as the settings file under INI holds them.
    ''' </summary>
    Public Structure Xml初期設定Data
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim XmlTotalPage As String
    End Structure

    Public Class mclsCommDB

        Private Const C_初期設定_File As String = "\INI\data.xml"

        Public mstrPATH As String
        Public Xml初期設定 As Xml初期設定Data
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public gintSYS_TYPE As Integer
        Public mintPrintSEQ_999 As Integer

        'ＣＳＶ書出し
        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        Private ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        Private ReadOnly serializer As New XmlSerializer(GetType(Xml初期設定Data))

        '---------------------------------------------------------------------------------------
        '//設定ファイル読込
        '---------------------------------------------------------------------------------------
        Public Function pfc共通開始(ByVal objMenu As Object) As Boolean
            Try
                Using sr As New StreamReader(mstrPATH + C_初期設定_File, Shift_JIS)
                    Xml初期設定 = CType(serializer.Deserialize(sr), Xml初期設定Data)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '//設定ファイル書戻し
        Public Sub psb共通終了()
            Using sw As New StreamWriter(mstrPATH + C_初期設定_File, False, Shift_JIS)
                serializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        '//データベース接続
        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '//システム日付の取得
        Public Sub pfcGetSysdate()
            Dim dtmNow As DateTime = Now
            mintSYSDATE = CInt(dtmNow.ToString("yyyyMMdd"))
            mintSYSDATE_Time = CInt(dtmNow.ToString("HHmmss"))
        End Sub

        '//メッセージ取得
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            Dim DB_COM As New OracleCommand("SELECT MSG1 FROM MSG WHERE CD BETWEEN :F AND :T ORDER BY CD", mcnnMate)
            DB_COM.Parameters.Add(New OracleParameter("F", intFrom))
            DB_COM.Parameters.Add(New OracleParameter("T", intTo))
            Try
                Dim objMsg As Object = DB_COM.ExecuteScalar()
                If objMsg Is Nothing OrElse IsDBNull(objMsg) Then Return False
                mstrMsg_1 = CStr(objMsg)
                Return True
            Catch ex As Exception
                psbログ出力ERR("clsCommDB", DB_COM.CommandText, ex)
                Return False
            End Try
        End Function

        '//ログ出力
        Public Sub psbログ出力(ByVal strText As String)
            If Xml初期設定.XmlLOG <> "1" Then Exit Sub
            Try
                Directory.CreateDirectory(Xml初期設定.XmlLOG_PATH)
                File.AppendAllText(Path.Combine(Xml初期設定.XmlLOG_PATH, Format(mintSYSDATE, "00000000") + ".log"),
                                   Now.ToString("yyyy/MM/dd HH:mm:ss ") + strText + vbCrLf, Shift_JIS)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            psbログ出力("ERR " + strPGMID + ":" + strSQL + If(ex Is Nothing, "", vbCrLf + ex.Message))
        End Sub

        '---------------------------------------------------------------------------------------
        '//ＣＳＶ書出しファイル指定 0:指定 1:キャンセル 2:拡張子違い
        '---------------------------------------------------------------------------------------
        Public Sub pfcCSV_Write_Main()
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                dlg.OverwritePrompt = False
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Exit Sub
                End If
                mstrCSV_Write_File_Name = dlg.FileName
                mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                If dlg.FileName.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                    mintCSV_Write_Status = 0
                Else
                    mintCSV_Write_Status = 2
                End If
            End Using
        End Sub

        '//ＣＳＶ一行書込み（blnAppend False で新規）
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
            Try
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                    sw.Write(strText.TrimEnd(ControlChars.Cr, ControlChars.Lf) + vbCrLf)
                End Using
                Return True
            Catch ex As Exception
                psbログ出力ERR(strPGMID, mstrCSV_Write_File_Name, ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
