' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: the statement is
' translated by OracleSql and run on the connection's SQLite database.
Imports Microsoft.Data.Sqlite

Public Class OracleCommand

    Public Property CommandText As String
    ''' <summary>
    ''' CommandType is stored but never read, so StoredProcedure still runs CommandText as SQL,
    ''' unlike OracleClient, which calls the named procedure.
    ''' </summary>
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OracleConnection
    Public Property Transaction As OracleTransaction
    Public ReadOnly Property Parameters As New List(Of OracleParameter)

    Public Function ExecuteReader() As OracleDataReader
        Using cmd As SqliteCommand = fncSqlite命令作成(), rdr As SqliteDataReader = cmd.ExecuteReader()
            Return New OracleDataReader(rdr)
        End Using
    End Function

    Public Function ExecuteNonQuery() As Integer
        Using cmd As SqliteCommand = fncSqlite命令作成()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    '***********************************************************************************************
    'SQLite の命令を作成
    '   確定・取消の済んだトランザクションは持たないものとして扱う。接続にトランザクションが
    '   開いているのに持っていなければ、SQLite が実行を拒む（Oracle と同じ）。
    '***********************************************************************************************
    Private Function fncSqlite命令作成() As SqliteCommand
        Dim cmd As SqliteCommand = Connection.mcnnSqlite.CreateCommand()
        cmd.CommandText = OracleSql.fncSQL変換(CommandText)
        If Transaction IsNot Nothing AndAlso Transaction.fnc処理中() Then
            cmd.Transaction = Transaction.mtrnSqlite
        End If
        For Each prm As OracleParameter In Parameters
            cmd.Parameters.AddWithValue(prm.ParameterName, If(prm.Value, DBNull.Value))
        Next
        Return cmd
    End Function

End Class
