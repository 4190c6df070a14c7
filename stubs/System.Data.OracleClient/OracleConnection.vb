' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: the connection opens
' a SQLite database through Microsoft.Data.Sqlite. Only the members that clsKMF and clsSKMF call.
Imports Microsoft.Data.Sqlite

Public Class OracleConnection

    ''' <summary>SQLite の接続文字列（Data Source=ファイル名 または :memory:）</summary>
    Public Property ConnectionString As String

    Friend mcnnSqlite As SqliteConnection

    Public Sub Open()
        mcnnSqlite = New SqliteConnection(ConnectionString)
        mcnnSqlite.Open()
        Call OracleSql.psbサーバー機能登録(mcnnSqlite)
    End Sub

    Public Sub Close()
        mcnnSqlite?.Close()
    End Sub

    ''' <summary>開いているトランザクションがあれば SQLite が例外を返す（入れ子は不可）</summary>
    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(mcnnSqlite.BeginTransaction())
    End Function

End Class
