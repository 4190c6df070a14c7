''' <summary>
''' Example of clsKMF.mclsKMF as a caller uses it: a database through the OracleClient stand-in (the
''' file on the command line, made from schema.sql when new), two customers registered, one loaded
''' back and renamed, and the customer index. It prints what the class returns.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        ' With no argument, the database is kmf.db in the current folder.
        Dim strDB As String = If(args.Length > 0, args(0), "kmf.db")
        ' Checked before Open, because opening a SQLite file that does not exist creates it and
        ' would hide that the schema is still needed.
        Dim blnNew As Boolean = Not IO.File.Exists(strDB)
        Dim objKMF As New clsKMF.mclsKMF

        objKMF.mcnnMate.ConnectionString = "Data Source=" & strDB
        objKMF.mcnnMate.Open()
        If blnNew Then
            ' schema.sql is read from the program's folder and split at every semicolon, so no
            ' statement may hold one inside a literal. Blank pieces, such as the one after the
            ' last semicolon, are skipped.
            For Each strSQL As String In IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")).Split(";"c)
                If strSQL.Trim() <> "" Then
                    Dim cmd As New OracleCommand With {.Connection = objKMF.mcnnMate, .CommandText = strSQL}
                    cmd.ExecuteNonQuery()
                End If
            Next
        End If
        ' The log sits beside the database with the extension changed: kmf.db logs to kmf.log.
        objKMF.mobjcommDB.mstrLogFile = IO.Path.ChangeExtension(strDB, ".log")
        objKMF.mintKaisya = 1
        objKMF.mlngTANTO = 1

        '顧客を２件登録
        Dim lngCD() As Long = {1001, 1002}
        Dim strNM() As String = {"山田 太郎", "佐藤 花子"}
        For ii As Integer = 0 To 1
            ' Each customer starts from sub顧客_Clear_All, as in the tests, and only the fields set
            ' below are given.
            objKMF.sub顧客_Clear_All()
            objKMF.mudtKMF(0).mintKAISYA = 1
            objKMF.mudtKMF(0).mlngCD = lngCD(ii)
            objKMF.mudtKMF(0).mlngCCD = lngCD(ii)
            objKMF.mudtKMF(0).mstrNM = strNM(ii)
            objKMF.mudtKMF(0).mintTENPO = 1
            objKMF.mudtKMF(0).mstrPGMID = "EXAMPLE"
            Console.WriteLine("fnc顧客_新規 " & lngCD(ii) & " : " & objKMF.fnc顧客_新規())
        Next

        '１件読込
        objKMF.sub顧客_Clear_All()
        objKMF.mudtKMF(0).mintKAISYA = 1
        objKMF.mudtKMF(0).mlngCD = 1001
        Console.WriteLine("fnc顧客_get 1001 : " & objKMF.fnc顧客_get())
        With objKMF.mudtKMF(0)
            Console.WriteLine("  CCD=" & .mlngCCD & " NM=" & .mstrNM & " TENPO=" & .mintTENPO &
                              " SETDATE=" & .mintSETDATE & " KOSTIME=" & .mintKOSTIME & " MYCARD=" & .mintMyCard)
        End With

        '名前の変更
        objKMF.mudtKMF(0).mstrNM = "山田 一郎"
        objKMF.mudtKMF(0).mstrPGMID = "EXAMPLE"
        ' fnc顧客_変更 writes only fields flagged in mbln有効 (J03 shows an unflagged TEL kept
        ' unchanged), so the new name is flagged here.
        objKMF.mbln有効(clsKMF.mclsKMF.KMFID.漢字名) = True
        Console.WriteLine("fnc顧客_変更 1001 : " & objKMF.fnc顧客_変更())

        '顧客インデックス
        Dim tbl As New DataTable
        ' J06 shows this index covers only company 1, with one row per CCD.
        Console.WriteLine("fncSQL_DataTable_Index_Get : " & objKMF.fncSQL_DataTable_Index_Get(tbl))
        For Each row As DataRow In tbl.Rows
            Console.WriteLine("  " & row("CD").ToString() & " " & row("NM").ToString())
        Next

        objKMF.mcnnMate.Close()
    End Sub

End Module
