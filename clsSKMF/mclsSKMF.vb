''' <summary>
''' The send-customer file SKMF, with the members that clsKMF uses. Statements run on mcnnMate inside
''' mtrnOracle, which the caller sets, and are never committed here.
''' </summary>
Public Class mclsSKMF

    ''' <summary>
    ''' The caller must set the connection, the log object and the transaction before
    ''' FncSQL_write_Exec_No runs. The log object is only reached when a statement fails.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mtrnOracle As OracleTransaction
    ''' <summary>
    ''' Read by Sub顧客パラメータ設定 when a SQL builder runs, so set these before calling Sub削除対象_SQL_作成 or
    ''' Sub削除_SQL_作成, not only before executing.
    ''' </summary>
    Public mintKaisya As Integer
    Public mlngCD As Long

    ''' <summary>
    ''' One command is reused for every statement. Parameters added by a builder stay on it until
    ''' FncSQL_write_Exec_No clears them, so build and execute as a pair.
    ''' </summary>
    Private mcmdMate As New OracleCommand
    Private Const mstrPGMID As String = "clsSKMF"

#Region "■■■ Metod Name    FncSQL_write_Exec_No                    "
    '***********************************************************************************************
    '送信顧客ファイルの更新（コミットしない）
    '   戻り値    :True   :OK   :False  :NG（呼出し元のトランザクションは取り消される）
    '   引数      :strSQL as String　：INSERT,UPDATE,DELETE    SQL
    '***********************************************************************************************
    Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
        Dim pfncRet As Boolean

        Try
            With mcmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mcnnMate
                .Transaction = mtrnOracle
            End With

            ' The affected-row count is discarded, so a statement that matches no rows still
            ' returns True.
            mcmdMate.ExecuteNonQuery()

            pfncRet = True

        Catch ex As Exception
            ' Rolls back the whole caller transaction, not just this statement. After False the
            ' caller has no open work left to commit.
            mtrnOracle.Rollback()
            ' The logged SQL carries the bind names (:KAISYA, :CD), not their values.
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            pfncRet = False
        Finally
            ' Sub削除対象_SQL_作成 / Sub削除_SQL_作成 の設定したパラメータは失敗時も外す
            mcmdMate.Parameters.Clear()
        End Try

        Return pfncRet

    End Function
#End Region

#Region "■■■ Metod Name    Sub削除対象_SQL_作成                    "
    '***********************************************************************************************
    '削除対象ＳＱＬ作成（mintKaisya / mlngCD の行を DELFLAG = 1 に）
    '   引数      :ByRef strSQL as String
    '***********************************************************************************************
    Public Sub Sub削除対象_SQL_作成(ByRef strSQL As String)
        ' ByRef hands the text back for the caller to pass to FncSQL_write_Exec_No. For example,
        ' with mintKaisya 1 and mlngCD 10, rows of company 1, customer 10 get DELFLAG 1 and other
        ' customers stay as they are.
        strSQL = "UPDATE SKMF SET DELFLAG = 1 WHERE KAISYA = :KAISYA AND CD = :CD"
        Call Sub顧客パラメータ設定()
    End Sub
#End Region

#Region "■■■ Metod Name    Sub削除_SQL_作成                    "
    '***********************************************************************************************
    '削除ＳＱＬ作成（mintKaisya / mlngCD の行を削除）
    '   引数      :ByRef strSQL as String
    '***********************************************************************************************
    Public Sub Sub削除_SQL_作成(ByRef strSQL As String)
        strSQL = "DELETE FROM SKMF WHERE KAISYA = :KAISYA AND CD = :CD"
        Call Sub顧客パラメータ設定()
    End Sub
#End Region

#Region "■■■ Metod Name    Sub顧客パラメータ設定                    "
    '***********************************************************************************************
    '会社コードと顧客コードをバインド変数として設定
    '***********************************************************************************************
    Private Sub Sub顧客パラメータ設定()
        ' Cleared first, so calling a builder twice does not leave duplicate KAISYA and CD
        ' parameters.
        mcmdMate.Parameters.Clear()
        Dim prmKaisya As New OracleParameter("KAISYA", OracleType.Number)
        ' The Integer is boxed here, so later changes to mintKaisya or mlngCD do not alter a
        ' statement already built.
        prmKaisya.Value = mintKaisya
        mcmdMate.Parameters.Add(prmKaisya)
        Dim prmCD As New OracleParameter("CD", OracleType.Number)
        prmCD.Value = mlngCD
        mcmdMate.Parameters.Add(prmCD)
    End Sub
#End Region

End Class
