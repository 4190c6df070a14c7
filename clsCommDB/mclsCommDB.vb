''' <summary>
''' The system's common DB class, with the members that clsKMF calls: the system log and the system
''' date.
''' </summary>
Public Class mclsCommDB

    ''' <summary>ログファイル（既定はカレントフォルダの clsCommDB.log）</summary>
    Public mstrLogFile As String = "clsCommDB.log"

    ''' <summary>pfcGetSysdate が設定するシステム日付（yyyyMMdd）と時刻（HHmmss）</summary>
    Public mintSYSDATE As Integer
    ''' <summary>
    ''' Holds the time as a plain number, so a leading zero is lost: 09:05:07 is stored as 90507,
    ''' not 090507. Both fields stay 0 until pfcGetSysdate is first called.
    ''' </summary>
    Public mintSYSDATE_Time As Integer

#Region "■■■ Metod Name    psbログ出力                    "
    '***********************************************************************************************
    'ログ出力（日付時刻付きで１行追加）
    '   引数１    :String    メッセージ
    '***********************************************************************************************
    Public Sub psbログ出力(ByVal strMsg As String)
        ' Each call opens, appends and closes the file; a missing file is created, and a relative
        ' mstrLogFile resolves against the current folder. A write failure throws to the caller,
        ' including from inside FncSQL_write_Exec_No's Catch, after its rollback.
        IO.File.AppendAllText(mstrLogFile, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strMsg & Environment.NewLine)
    End Sub
#End Region

#Region "■■■ Metod Name    psbログ出力ERR                    "
    '***********************************************************************************************
    'エラーログ出力（ログと利用者への表示。クラスライブラリには画面が無いので標準エラーへ）
    '   引数１    :String    プログラムＩＤ
    '   引数２    :String    失敗したＳＱＬ
    '   引数３    :Object    （未使用）
    '***********************************************************************************************
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal obj As Object)
        ' Writes the log first and then the same text to standard error, so both show one
        ' identical line.
        Call psbログ出力ERR_LOG(strPGMID, strSQL, obj)
        Console.Error.WriteLine(fncERR行(strPGMID, strSQL))
    End Sub
#End Region

#Region "■■■ Metod Name    psbログ出力ERR_LOG                    "
    '***********************************************************************************************
    'エラーログ出力（ログのみ。自動実行用）
    '***********************************************************************************************
    Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strSQL As String, ByVal obj As Object)
        ' The same line as psbログ出力ERR, without the console output, for runs with no one watching.
        Call psbログ出力(fncERR行(strPGMID, strSQL))
    End Sub
#End Region

#Region "■■■ Metod Name    fncERR行                    "
    '***********************************************************************************************
    'エラーログの１行（改行は空白に）
    '***********************************************************************************************
    Private Function fncERR行(ByVal strPGMID As String, ByVal strSQL As String) As String
        ' CR and LF are each replaced, so a CRLF becomes two spaces. For example, "SELECT *" CRLF
        ' "FROM KMF" from clsSKMF logs as "ERR clsSKMF SQL:SELECT *  FROM KMF", and a multi-line
        ' statement stays on one log line.
        Return "ERR " & strPGMID & " SQL:" & Replace(Replace(strSQL, vbCr, " "), vbLf, " ")
    End Function
#End Region

#Region "■■■ Metod Name    pfcGetSysdate                    "
    '***********************************************************************************************
    'システム日付取得（このマシンの時計）
    '   戻り値    :True
    '***********************************************************************************************
    Public Function pfcGetSysdate() As Boolean
        ' Now is read once, so the date and the time below come from the same instant and cannot
        ' straddle midnight.
        Dim dteNow As Date = Now
        ' For example, 15 June 2024 gives 20240615, which fits in Integer.
        mintSYSDATE = CInt(Format(dteNow, "yyyyMMdd"))
        mintSYSDATE_Time = CInt(Format(dteNow, "HHmmss"))
        ' Nothing here can fail except the conversions, so the result is fixed and callers may
        ' ignore it.
        Return True
    End Function
#End Region

End Class
