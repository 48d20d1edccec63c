'*******************************************************************************************
'* Stand-in for the in-house master classes. Each Check looks a code up under the company
'* and sets its name; the classes hold only the members that the program uses.
'*******************************************************************************************
Imports clsCommDB

Namespace clsCommDB
    Friend Module modMaster
        ''' <summary>
        ''' Reads the first column of one row, or Nothing when no row is found.
        ''' </summary>
        Friend Function fncRead(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray objValue() As Object) As Object()
            Dim DB_COM As New OracleCommand(strSQL, cnn)
            For intI As Integer = 0 To objValue.Length - 1
                DB_COM.Parameters.Add(New OracleParameter("P" & intI, objValue(intI)))
            Next
            Using DB_READER As OracleDataReader = DB_COM.ExecuteReader()
                If Not DB_READER.Read() Then Return Nothing
                Dim objRow(DB_READER.FieldCount - 1) As Object
                DB_READER.GetValues(objRow)
                Return objRow
            End Using
        End Function

        ''' <summary>
        ''' Looks NM up by KAISYA and a key column (CD unless named) in one master table.
        ''' </summary>
        Friend Function fncName_Get(ByVal cnn As OracleConnection, ByVal strTable As String, ByVal intKaisya As Integer, ByVal objCd As Object, ByRef strName As String,
                                    Optional ByVal strKey As String = "CD") As Boolean
            Dim objRow() As Object = fncRead(cnn, "SELECT NM FROM " & strTable & " WHERE KAISYA = :P0 AND " & strKey & " = :P1 ORDER BY 1", intKaisya, objCd)
            strName = ""
            If objRow Is Nothing Then Return False
            strName = If(IsDBNull(objRow(0)), "", CStr(objRow(0)))
            Return True
        End Function
    End Module

    Public MustInherit Class mclsMaster
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
    End Class
End Namespace

Namespace clsTENPO
    Public Class mclsTENPO
        Inherits mclsMaster
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mstrTENPO_Name As String

        Public Function fncTENPO_Check() As Boolean
            Return fncName_Get(mcnnMate, "TENPO", mintKAISYA, mintCD, mstrTENPO_Name)
        End Function
    End Class
End Namespace

Namespace clsBUNRI
    Public Class mclsBUNRI
        Inherits mclsMaster
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mstrBUNRI_Name As String

        Public Function fncBUNRI_Check() As Boolean
            Return fncName_Get(mcnnMate, "BUNRI", mintKAISYA, mintCD, mstrBUNRI_Name)
        End Function
    End Class
End Namespace

Namespace clsBUMON
    Public Class mclsBUMON
        Inherits mclsMaster
        Public mintKaisya As Integer
        Public mintCd As Integer
        Public mstrBumon_Name As String

        Public Function fncBumon_Check() As Boolean
            Return fncName_Get(mcnnMate, "BUMON", mintKaisya, mintCd, mstrBumon_Name)
        End Function
    End Class
End Namespace

Namespace clsMAKER
    Public Class mclsMAKER
        Inherits mclsMaster
        Public mintKaisya As Integer
        Public mintCd As Integer
        Public mstrMaker_Name As String

        Public Function fncMaker_Check() As Boolean
            Return fncName_Get(mcnnMate, "MAKER", mintKaisya, mintCd, mstrMaker_Name)
        End Function
    End Class
End Namespace

Namespace clsHINBAN
    Public Class mclsHINBAN
        Inherits mclsMaster
        Public mintKAISYA As Integer
        Public mstrHINBAN As String
        Public mstrHINBAN_NM As String

        ''' <summary>
        ''' Looks the product number up under the company, whatever its maker.
        ''' </summary>
        Public Function Fnc品番_Check_2() As Boolean
            Return fncName_Get(mcnnMate, "HINBAN", mintKAISYA, mstrHINBAN, mstrHINBAN_NM, "HINBAN")
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Structure SNAME項目
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNM As String
        Dim mstrNM2 As String
        Dim mdecVALUE1 As Decimal
    End Structure

    Public Class mclsSNAME
        Inherits mclsMaster
        Public mudtSNAME(0) As SNAME項目

        ''' <summary>
        ''' Fills mudtSNAME(0) from KAISYA, MAIN and SUB.
        ''' </summary>
        Public Function fncその他名_get() As Boolean
            Dim objRow() As Object
            With mudtSNAME(0)
                objRow = fncRead(mcnnMate, "SELECT NM, NM2, VALUE1 FROM SNAME WHERE KAISYA = :P0 AND MAIN = :P1 AND SUB = :P2", .mintKAISYA, .mintMAIN, .mlngSUB)
                If objRow Is Nothing Then Return False
                .mstrNM = If(IsDBNull(objRow(0)), "", CStr(objRow(0)))
                .mstrNM2 = If(IsDBNull(objRow(1)), "", CStr(objRow(1)))
                .mdecVALUE1 = If(IsDBNull(objRow(2)), 0D, CDec(objRow(2)))
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYSTM
    Public Structure SYSTM項目
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure

    Public Class mclsSYSTM
        Inherits mclsMaster
        Public mudtSYSTM(0) As SYSTM項目

        Public Sub subシステム_Clear_All()
            mudtSYSTM(0) = New SYSTM項目
        End Sub

        Public Function fncシステム_get() As Boolean
            Dim objRow() As Object = fncRead(mcnnMate, "SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :P0", mudtSYSTM(0).mintKAISYA)
            If objRow Is Nothing Then Return False
            mudtSYSTM(0).mintHAJIME = If(IsDBNull(objRow(0)), 0, CInt(objRow(0)))
            mudtSYSTM(0).mintSIME = If(IsDBNull(objRow(1)), 0, CInt(objRow(1)))
            Return True
        End Function
    End Class
End Namespace

Namespace clsDBNRI
    Public Class mclsDBNRI
        Inherits mclsMaster
    End Class
End Namespace

Namespace clsSIIRE
    Public Class mclsSIIRE
        Inherits mclsMaster
    End Class
End Namespace

Namespace clsSYOHN
    Public Class mclsSYOHN
        Inherits mclsMaster
        Public mintSyohnTenpoLock As Integer
    End Class
End Namespace

Namespace cls共通
    Public Class mFrmPassWord
    End Class

    Public Class mCls日付管理
    End Class
End Namespace

Namespace frmMASTER_GET
    Public Class mfrmMASTER_GET
        Public mcnnMate As OracleConnection
    End Class
End Namespace
