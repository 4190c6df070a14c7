' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: a SQLite transaction.
Imports Microsoft.Data.Sqlite

Public Class OracleTransaction

    Friend mtrnSqlite As SqliteTransaction

    Friend Sub New(ByVal trnSqlite As SqliteTransaction)
        mtrnSqlite = trnSqlite
    End Sub

    Public Sub Commit()
        mtrnSqlite.Commit()
    End Sub

    Public Sub Rollback()
        mtrnSqlite.Rollback()
    End Sub

    ''' <summary>確定も取消もされていなければ True</summary>
    Friend Function fnc処理中() As Boolean
        Return mtrnSqlite.Connection IsNot Nothing
    End Function

End Class
