''' <summary>
''' Test helpers: a fresh stand-in database made from src/schema.sql, rows added with bound values,
''' and tables read back.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestDB

    ''' <summary>スキーマから作った新しいメモリ上の DB に接続した mclsKMF（会社 1、ログは一時ファイル）</summary>
    Friend Function fncKMF作成() As mclsKMF
        Dim objKMF As New mclsKMF
        ' A fresh in-memory database is opened for each object, so tests share no rows; test
        ' parallelization is switched off for the assembly.
        objKMF.mcnnMate.ConnectionString = "Data Source=:memory:"
        objKMF.mcnnMate.Open()
        ' The schema is split on ';', so a semicolon inside a literal in schema.sql would break a
        ' statement. Blank pieces, such as the one after the last ';', are skipped.
        For Each strSQL As String In IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")).Split(";"c)
            If strSQL.Trim() <> "" Then
                Dim cmd As New OracleCommand With {.Connection = objKMF.mcnnMate, .CommandText = strSQL}
                cmd.ExecuteNonQuery()
            End If
        Next
        ' Log output goes to a new temporary file, which fncログ reads back.
        objKMF.mobjcommDB.mstrLogFile = IO.Path.GetTempFileName()
        objKMF.mintKaisya = 1
        ' Company 1 is set on both the object and its first record, matching the KAISYA default in
        ' psbKMF追加.
        objKMF.mudtKMF(0).mintKAISYA = 1
        Return objKMF
    End Function

    ''' <summary>列名と値を交互に並べて１行追加</summary>
    Friend Sub psb行追加(ByVal objKMF As mclsKMF, ByVal strTable As String, ByVal ParamArray objPairs() As Object)
        Dim cmd As New OracleCommand With {.Connection = objKMF.mcnnMate}
        Dim lstCol As New List(Of String)
        ' Pairs are read as name, value; an odd count makes objPairs(ii + 1) go past the end.
        For ii As Integer = 0 To objPairs.Length - 1 Step 2
            lstCol.Add(CStr(objPairs(ii)))
            ' String values are bound as VarChar and all others as Number. Parameters are named by
            ' pair index: P0, P2, and so on.
            Dim prm As New OracleParameter("P" & ii, If(TypeOf objPairs(ii + 1) Is String, OracleType.VarChar, OracleType.Number))
            prm.Value = objPairs(ii + 1)
            cmd.Parameters.Add(prm)
        Next
        ' Column and table names go into the text; only the values are bound.
        cmd.CommandText = "INSERT INTO " & strTable & " (" & String.Join(",", lstCol) & ") VALUES (" &
                          String.Join(",", cmd.Parameters.Select(Function(p) ":" & p.ParameterName)) & ")"
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>KMF に１行追加。指定の無い列は会社 1、店舗 1、ほかの数値は 0。</summary>
    Friend Sub psbKMF追加(ByVal objKMF As mclsKMF, ByVal ParamArray objPairs() As Object)
        ' Defaults for the KMF columns; a pair passed by the caller replaces the default with the
        ' same name.
        Dim lst As New List(Of Object) From {"KAISYA", 1, "TENPO", 1, "CHIKU", 0, "RANK", 1, "NYUKAI", 0, "UDATE", 0,
            "PDATE", 0, "PTIME", 0, "POINT", 0, "MEIFLG", 0, "KAKFLG", 0, "UOYACD", 0, "KYAKUKUBN", 0, "TYMD", 0,
            "YUKODATE", 0, "DELDATE", 0, "SIME1", 0, "SIME2", 0, "SIME3", 0, "SIME4", 0}
        For ii As Integer = 0 To objPairs.Length - 1 Step 2
            ' A name not in the defaults, such as "CD" or "NM", gives -1 and is appended with its
            ' value.
            Dim jj As Integer = lst.IndexOf(objPairs(ii))
            If jj >= 0 Then
                lst(jj + 1) = objPairs(ii + 1)
            Else
                lst.AddRange({objPairs(ii), objPairs(ii + 1)})
            End If
        Next
        psb行追加(objKMF, "KMF", lst.ToArray())
    End Sub

    ''' <summary>KMF / SKMF の行のうち条件（DataTable.Select の式）に合うもの、履歴コード順</summary>
    Friend Function fnc行(ByVal objKMF As mclsKMF, ByVal strTable As String, ByVal strFilter As String) As DataRow()
        Dim cmd As New OracleCommand With {.Connection = objKMF.mcnnMate, .CommandText = "SELECT * FROM " & strTable}
        Dim tbl As New DataTable
        tbl.Load(cmd.ExecuteReader())
        ' An empty filter returns every row; the rows are always sorted by CCD.
        Return tbl.Select(strFilter, "CCD")
    End Function

    Friend Function fncログ(ByVal objKMF As mclsKMF) As String
        Return IO.File.ReadAllText(objKMF.mobjcommDB.mstrLogFile)
    End Function

    Friend Function fnc今日() As Decimal
        ' For example, 1 March 2024 gives 20240301.
        Return CDec(Format(Now, "yyyyMMdd"))
    End Function

    ''' <summary>表の列を上から並べる（"10,20" の形）</summary>
    Friend Function fnc列(ByVal tbl As DataTable, ByVal strColumn As String) As String
        ' Each value is trimmed, so padded text comes back as "10" rather than "10 ".
        Return String.Join(",", tbl.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(strColumn)).Trim()))
    End Function

End Module
