'###################################################################################################
''*　機能 : System.Data.OracleClient のスタンドイン (代替品)
''*　       Oracle サーバーの代わりに MariaDB (sql_mode=ORACLE) へ MySqlConnector で転送する
''*　       バインド変数 :NAME → @NAME、Oracle 外部結合 "X = T.c(+)" → LEFT JOIN に変換
'###################################################################################################
Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable
        Friend mcnn As MySqlConnection
        Friend mtrn As OracleTransaction

        Public Sub New()
            mcnn = New MySqlConnection
        End Sub
        Public Sub New(ByVal connectionString As String)
            mcnn = New MySqlConnection(connectionString)
        End Sub
        Public Property ConnectionString As String
            Get
                Return mcnn.ConnectionString
            End Get
            Set(ByVal value As String)
                mcnn.ConnectionString = value
            End Set
        End Property
        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnn.State
            End Get
        End Property
        ''' <summary>
        ''' Unlike the real class, which reaches an Oracle server, Open opens a MySqlConnector
        ''' connection and switches the session's sql_mode to ORACLE, so later commands run on
        ''' MariaDB.
        ''' </summary>
        Public Sub Open()
            mcnn.Open()
            Using cmd As New MySqlCommand("SET SESSION sql_mode='ORACLE'", mcnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        Public Sub Close()
            mtrn = Nothing
            mcnn.Close()
        End Sub
        Public Function BeginTransaction() As OracleTransaction
            mtrn = New OracleTransaction(Me, mcnn.BeginTransaction())
            Return mtrn
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
            mcnn.Dispose()
        End Sub
    End Class

    Public Class OracleTransaction
        Implements IDisposable
        Friend mtrn As MySqlTransaction
        Public ReadOnly Property Connection As OracleConnection

        Friend Sub New(ByVal cnn As OracleConnection, ByVal trn As MySqlTransaction)
            Connection = cnn
            mtrn = trn
        End Sub
        Public Sub Commit()
            mtrn.Commit()
            subEnd()
        End Sub
        Public Sub Rollback()
            mtrn.Rollback()
            subEnd()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mtrn.Dispose()
            subEnd()
        End Sub
        Private Sub subEnd()
            If Connection.mtrn Is Me Then Connection.mtrn = Nothing
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OracleParameter
            Dim prm As New OracleParameter(name, value)
            Add(prm)
            Return prm
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub
        Public Sub New(ByVal sql As String, Optional ByVal cnn As OracleConnection = Nothing, Optional ByVal trn As OracleTransaction = Nothing)
            CommandText = sql
            Connection = cnn
            Transaction = trn
        End Sub
        Public Function ExecuteNonQuery() As Integer
            Using cmd As MySqlCommand = fncMySqlCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
        Public Function ExecuteScalar() As Object
            Using cmd As MySqlCommand = fncMySqlCommand()
                Return fncNumber(cmd.ExecuteScalar())
            End Using
        End Function
        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(fncMySqlCommand().ExecuteReader())
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' 実行用の MySqlCommand (トランザクション未指定なら接続中のものを使う)
        Friend Function fncMySqlCommand() As MySqlCommand
            Dim trn As OracleTransaction = If(Transaction, Connection.mtrn)
            Dim cmd As New MySqlCommand(fncConvertSQL(CommandText), Connection.mcnn, If(trn Is Nothing, Nothing, trn.mtrn))
            For Each prm As OracleParameter In Parameters
                cmd.Parameters.AddWithValue("@" & prm.ParameterName.TrimStart(":"c), prm.Value)
            Next
            Return cmd
        End Function

        ' Oracle の NUMBER は末尾の 0 を持たない (NUMBER(11,2) の 1000 は 1000.00 でなく 1000)
        Friend Shared Function fncNumber(ByVal obj As Object) As Object
            ' Dividing by one written with 28 decimals gives the smallest exact scale: 1000.00
            ' becomes 1000, and 12.50 becomes 12.5.
            If TypeOf obj Is Decimal Then Return CDec(obj) / 1.0000000000000000000000000000D
            Return obj
        End Function

        ' Oracle の SQL を MariaDB 用に変換: 外部結合 (+) と :NAME (文字列リテラル内は除く)
        Friend Shared Function fncConvertSQL(ByVal strSQL As String) As String
            If strSQL.Contains("(+)") Then strSQL = fncOuterJoin(strSQL)
            ' The real provider passes :NAME to Oracle unchanged; here a quoted literal is matched
            ' whole first, so in a = :ID AND b = 'x:y' only :ID becomes @ID, the name
            ' fncMySqlCommand gives the parameter.
            Return Regex.Replace(strSQL, "'[^']*'|:(\w+)", Function(m) If(m.Groups(1).Success, "@" & m.Groups(1).Value, m.Value))
        End Function

        ' "AND X = T.c(+)" を WHERE から外し、T を FROM の , 並びから LEFT JOIN T ON ... へ移す
        Private Shared Function fncOuterJoin(ByVal strSQL As String) As String
            ' Example: FROM A a, B b WHERE a.k = 1 AND a.id = b.id(+) becomes FROM A a LEFT JOIN B
            ' b ON a.id = b.id WHERE a.k = 1; several (+) conditions on one alias share one ON,
            ' joined by AND.
            Const PAT As String = "\s+AND\s+([\w.]+)\s*=\s*(\w+)\.(\w+)\s*\(\+\)"
            Dim dicON As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(strSQL, PAT, RegexOptions.IgnoreCase)
                Dim strT As String = m.Groups(2).Value
                If Not dicON.ContainsKey(strT) Then dicON(strT) = New List(Of String)
                dicON(strT).Add(m.Groups(1).Value & " = " & strT & "." & m.Groups(3).Value)
            Next
            strSQL = Regex.Replace(strSQL, PAT, "", RegexOptions.IgnoreCase)
            Dim mFrom As Match = Regex.Match(strSQL, "\bFROM\s+([^()]+?)\s+WHERE\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim lstInner As New List(Of String), strJoin As String = ""
            For Each strTbl As String In mFrom.Groups(1).Value.Split(","c)
                strTbl = strTbl.Trim()
                Dim strAlias As String = strTbl.Split(" "c).Last()
                If dicON.ContainsKey(strAlias) Then
                    strJoin &= " LEFT JOIN " & strTbl & " ON " & String.Join(" AND ", dicON(strAlias))
                Else
                    lstInner.Add(strTbl)
                End If
            Next
            Dim strInner As String = String.Join(", ", lstInner)
            ' Two or more comma tables are parenthesized because MariaDB binds JOIN tighter than
            ' the comma, so an ON clause could not otherwise see the earlier tables.
            If lstInner.Count > 1 Then strInner = "(" & strInner & ")"
            Return strSQL.Substring(0, mFrom.Groups(1).Index) & strInner & strJoin & strSQL.Substring(mFrom.Groups(1).Index + mFrom.Groups(1).Length)
        End Function
    End Class

    Public Class OracleDataReader
        Implements IDisposable
        Private mrdr As MySqlDataReader

        Friend Sub New(ByVal rdr As MySqlDataReader)
            mrdr = rdr
        End Sub
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return OracleCommand.fncNumber(mrdr(name))
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return OracleCommand.fncNumber(mrdr(i))
            End Get
        End Property
        Public ReadOnly Property FieldCount As Integer
            Get
                Return mrdr.FieldCount
            End Get
        End Property
        Public ReadOnly Property HasRows As Boolean
            Get
                Return mrdr.HasRows
            End Get
        End Property
        Public Function Read() As Boolean
            Return mrdr.Read()
        End Function
        Public Function GetValue(ByVal i As Integer) As Object
            Return OracleCommand.fncNumber(mrdr.GetValue(i))
        End Function
        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return mrdr.IsDBNull(i)
        End Function
        Public Sub Close()
            mrdr.Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mrdr.Dispose()
        End Sub
    End Class

    Public Class OracleDataAdapter
        Public Property SelectCommand As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            SelectCommand = cmd
        End Sub
        Public Sub New(ByVal sql As String, ByVal cnn As OracleConnection)
            SelectCommand = New OracleCommand(sql, cnn)
        End Sub
        Public Function Fill(ByVal dtb As DataTable) As Integer
            Using cmd As MySqlCommand = SelectCommand.fncMySqlCommand(), dad As New MySqlDataAdapter(cmd)
                Dim intRows As Integer = dad.Fill(dtb)
                For Each dtr As DataRow In dtb.Rows
                    For Each col As DataColumn In dtb.Columns
                        If col.DataType Is GetType(Decimal) AndAlso Not dtr.IsNull(col) Then dtr(col) = OracleCommand.fncNumber(dtr(col))
                    Next
                Next
                dtb.AcceptChanges()
                Return intRows
            End Using
        End Function
    End Class

End Namespace
