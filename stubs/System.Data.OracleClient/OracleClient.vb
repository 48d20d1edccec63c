'*******************************************************************************************
'* Stand-in for System.Data.OracleClient. There is no Oracle server here: the connection,
'* command and reader hand the program's SQL on to PostgreSQL through Npgsql. The command
'* rewrites Oracle's outer-join marker (+) into LEFT JOIN before it hands the SQL on.
'*******************************************************************************************
Imports System.Data.Common
Imports Npgsql

Namespace System.Data.OracleClient

    Public NotInheritable Class OracleConnection

        Friend ReadOnly mcnnPg As New NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strConnection As String)
            ' The string goes to NpgsqlConnection as it stands, so it must use Npgsql keywords
            ' such as Host and Username, not the Oracle ones that the real OracleConnection
            ' parses.
            mcnnPg.ConnectionString = strConnection
        End Sub

        Public Property ConnectionString() As String
            Get
                Return mcnnPg.ConnectionString
            End Get
            Set(ByVal value As String)
                mcnnPg.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mcnnPg.State
            End Get
        End Property

        Public Sub Open()
            mcnnPg.Open()
        End Sub

        Public Sub Close()
            mcnnPg.Close()
        End Sub
    End Class

    Public NotInheritable Class OracleParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal strName As String, ByVal objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    Public NotInheritable Class OracleCommand

        Public CommandText As String
        Public Connection As OracleConnection
        Public ReadOnly Parameters As New List(Of OracleParameter)
        Private mcmdPg As NpgsqlCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Private Function fncPgCommand() As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(fncOuterJoin(CommandText), Connection.mcnnPg)
            For Each prm As OracleParameter In Parameters
                cmd.Parameters.AddWithValue(prm.ParameterName.TrimStart(":"c), If(prm.Value, DBNull.Value))
            Next
            mcmdPg = cmd
            Return cmd
        End Function

        Public Sub Cancel()
            If mcmdPg IsNot Nothing Then mcmdPg.Cancel()
        End Sub

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(fncPgCommand().ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As NpgsqlCommand = fncPgCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        '---------------------------------------------------------------------------------------
        ' Rewrites "FROM a X, b Y WHERE ... AND Y.c(+) = X.c ..." into
        ' "FROM a X CROSS JOIN ... LEFT JOIN b Y ON Y.c = X.c ... WHERE ...". A table whose
        ' columns carry (+) leaves the FROM list and takes those conditions, marker removed, as
        ' its ON; the other tables stay and join by CROSS JOIN. SQL without (+) is unchanged.
        '---------------------------------------------------------------------------------------
        Private Shared Function fncOuterJoin(ByVal strSQL As String) As String
            If strSQL Is Nothing OrElse Not strSQL.Contains("(+)") Then Return strSQL

            ' Only the span from the first FROM to the next WHERE, and the WHERE up to GROUP BY,
            ' ORDER BY or the end, is rebuilt; text before FROM is kept as it is.
            Dim mFrom As Match = Regex.Match(strSQL, "\bFROM\b(?<from>.*?)\bWHERE\b(?<where>.*?)(?<tail>\bGROUP\s+BY\b.*|\bORDER\s+BY\b.*|$)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not mFrom.Success Then Return strSQL

            ' Conditions split on AND, keeping "x BETWEEN a AND b" whole.
            Dim lstCond As New List(Of String)
            For Each strPart As String In Regex.Split(mFrom.Groups("where").Value, "\bAND\b", RegexOptions.IgnoreCase)
                ' For example, "A.D BETWEEN 1 AND 5 AND Y.C(+) = X.C" splits into "A.D BETWEEN 1",
                ' "5" and "Y.C(+) = X.C". The first piece ends in BETWEEN 1, so 5 is joined back
                ' to give "A.D BETWEEN 1 AND 5".
                If lstCond.Count > 0 AndAlso Regex.IsMatch(lstCond(lstCond.Count - 1), "\bBETWEEN\s+\S+\s*$", RegexOptions.IgnoreCase) Then
                    lstCond(lstCond.Count - 1) &= " AND " & strPart.Trim
                Else
                    lstCond.Add(strPart.Trim)
                End If
            Next

            Dim dicOn As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            Dim lstWhere As New List(Of String)
            For Each strCond As String In lstCond
                If strCond = "" Then Continue For
                Dim mOuter As Match = Regex.Match(strCond, "(\w+)\.\w+\s*\(\+\)")
                If mOuter.Success Then
                    If Not dicOn.ContainsKey(mOuter.Groups(1).Value) Then dicOn(mOuter.Groups(1).Value) = New List(Of String)
                    dicOn(mOuter.Groups(1).Value).Add(strCond.Replace("(+)", ""))
                Else
                    lstWhere.Add(strCond)
                End If
            Next

            Dim lstInner As New List(Of String)
            Dim lstOuter As New List(Of String)
            For Each strTable As String In mFrom.Groups("from").Value.Split(","c)
                Dim strWords() As String = strTable.Trim.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                If strWords.Length = 0 Then Continue For
                ' The last word is taken as the alias, so "TENPO T" gives T. A table written with
                ' no alias is matched by its own name, without regard to case.
                Dim strAlias As String = strWords(strWords.Length - 1)
                If dicOn.ContainsKey(strAlias) Then
                    lstOuter.Add(" LEFT JOIN " & String.Join(" ", strWords) & " ON " & String.Join(" AND ", dicOn(strAlias)))
                Else
                    lstInner.Add(String.Join(" ", strWords))
                End If
            Next

            ' "FROM A X, B Y WHERE X.K = 1 AND Y.C(+) = X.C ORDER BY 1" becomes "FROM A X LEFT
            ' JOIN B Y ON Y.C = X.C", a line break, " WHERE X.K = 1", a line break, then "ORDER BY
            ' 1". Every LEFT JOIN follows all the CROSS JOINed tables, in FROM order.
            Return strSQL.Substring(0, mFrom.Index) & "FROM " & String.Join(" CROSS JOIN ", lstInner) & String.Join("", lstOuter) & ControlChars.CrLf &
                   If(lstWhere.Count > 0, " WHERE " & String.Join(ControlChars.CrLf & " AND ", lstWhere) & ControlChars.CrLf, "") &
                   mFrom.Groups("tail").Value
        End Function
    End Class

    '-------------------------------------------------------------------------------------------
    ' Hands every read on to the Npgsql reader. Column names come back upper-cased, as Oracle
    ' gives them, and a second Close does nothing.
    '-------------------------------------------------------------------------------------------
    Public NotInheritable Class OracleDataReader
        Inherits DbDataReader

        Private ReadOnly mReader As NpgsqlDataReader

        Friend Sub New(ByVal rdr As NpgsqlDataReader)
            mReader = rdr
        End Sub

        Public Overrides Sub Close()
            If Not mReader.IsClosed Then mReader.Close()
        End Sub

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return mReader.GetName(ordinal).ToUpperInvariant
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim dtb As DataTable = mReader.GetSchemaTable()
            If dtb IsNot Nothing Then
                For Each row As DataRow In dtb.Rows
                    row("ColumnName") = CStr(row("ColumnName")).ToUpperInvariant
                Next
            End If
            Return dtb
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return mReader.GetOrdinal(name)
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return mReader(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mReader(name)
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mReader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mReader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mReader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mReader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mReader.RecordsAffected
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Return mReader.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return mReader.NextResult()
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return mReader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return mReader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return mReader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return mReader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return mReader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return mReader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return mReader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return mReader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return mReader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return mReader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return mReader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return mReader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return mReader.GetInt64(ordinal)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return mReader.GetString(ordinal)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return mReader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return mReader.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return mReader.IsDBNull(ordinal)
        End Function
    End Class

End Namespace
