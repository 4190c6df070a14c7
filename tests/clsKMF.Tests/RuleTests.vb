''' <summary>
''' The error paths and rules that the jobs rest on, as mclsKMF's comments and the issues state them.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub 照会の失敗はFalseかマイナス1を返しログに残る()
        ' Each test builds its own object through fncKMF作成, so it starts from the schema with no
        ' rows and with company 1 set.
        Dim objKMF As mclsKMF = fncKMF作成()
        objKMF.mlngCd = 10
        ' With no matching data the lookup returns 0, so the -1 below can come only from the query
        ' failing and never from an empty result.
        Assert.Equal(0, objKMF.Fnc直近売掛締日取得(20240101))
        ' Closing the shared connection makes every later query fail; this is how the test reaches
        ' the -1 and False paths of all three methods.
        objKMF.mcnnMate.Close()

        Assert.Equal(-1, objKMF.Fnc直近売掛締日取得(20240101))
        Assert.False(objKMF.FncKMF_DataTable_Get_CCD(New DataTable, 0, 99))
        Assert.False(objKMF.fncSQL_DataTable_EXEC("SELECT CD FROM KMF"))
        ' Each failure writes a line to the temporary log file, holding the SQL that failed. The
        ' prefixes below differ in their spacing after "SQL:", so they must stay exactly as the
        ' class logs them.
        Dim strLog As String = fncログ(objKMF)
        Assert.Contains("ERR clsKMF SQL: SELECT NVL(MAX(S_DATE), 0 )", strLog)
        Assert.Contains("ERR clsKMF SQL: SELECT  NVL(A.CD      ,0  )  AS GKAYKU", strLog)
        Assert.Contains("ERR clsKMF SQL:SELECT CD FROM KMF", strLog)
    End Sub

    <Fact>
    Public Sub 更新の失敗は呼出し元のトランザクションを取り消し_自動実行ではログだけに残る()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "元")
        ' Console.Error is captured here so the test can check whether a failure is shown on the
        ' console as well as logged.
        Dim swErr As New IO.StringWriter
        Dim twErr As IO.TextWriter = Console.Error
        Console.SetError(swErr)
        Try
            ' The caller opens the transaction and hands it to the class through mtrnOracle; the
            ' write method runs inside it.
            objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
            Assert.True(objKMF.FncSQL_write_Exec_No("UPDATE KMF SET NM = '先' WHERE CCD = 10"))
            ' The failing update returns False and also undoes the update on the line above. This
            ' is why NM still reads "元" after the Try block.
            Assert.False(objKMF.FncSQL_write_Exec_No("UPDATE NOTABLE SET X = 1"))
            Assert.Contains("ERR clsKMF SQL:UPDATE NOTABLE SET X = 1", swErr.ToString())

            objKMF.gblnAutoRun = True
            ' A new transaction is opened because the failure above ended the previous one.
            objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
            Assert.False(objKMF.FncSQL_write_Exec_No("UPDATE NOTABLE2 SET X = 1"))
            Assert.DoesNotContain("NOTABLE2", swErr.ToString())
        Finally
            ' Console.Error is restored in Finally so that a failed assert does not leave later
            ' tests writing into the StringWriter.
            Console.SetError(twErr)
        End Try

        Assert.Equal("元", CStr(fnc行(objKMF, "KMF", "CCD = 10")(0)("NM")))
        Dim strLog As String = fncログ(objKMF)
        Assert.Contains("ERR clsKMF SQL:UPDATE NOTABLE SET X = 1", strLog)
        Assert.Contains("ERR clsKMF SQL:UPDATE NOTABLE2 SET X = 1", strLog)
    End Sub

    <Fact>
    Public Sub 取引日付は前にしか進まず_古い日付や日時では変えずにTrueを返す()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "UDATE", 20240201, "PDATE", 20240201, "PTIME", 120000, "POINT", 10, "HENDATE", 1)
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        ' The date equals the stored UDATE and PDATE and the time 0 is earlier, so nothing moves.
        ' The call must still report success.
        Assert.True(objKMF.Fnc取引日付_Syori(0, 20240201, 0, 1, 10, 10, 0, 0, 20240301, 1, 0))
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240201, 115959, 1, 10, 10, 99, 20240301, 1))
        objKMF.mtrnOracle.Commit()

        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 10")(0)
        Assert.Equal("20240201,20240201,120000,10,1",
                     String.Join(",", {"UDATE", "PDATE", "PTIME", "POINT", "HENDATE"}.Select(Function(c) CStr(row(c)))))
    End Sub

    <Fact>
    Public Sub 負のシステム時刻ではポイントを書かない()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "PDATE", 20240101, "PTIME", 100000, "POINT", 10, "POINTNOR", 3)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "PDATE", 20240101, "PTIME", 100000, "POINT", 10, "POINTNOR", 3)
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240301, 90000, 1, 10, 10, 99, 20240301, -103015))
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240301, 90000, 1, 10, 11, 99, 9, 20240301, -103015, 0))
        objKMF.mtrnOracle.Commit()

        For Each row As DataRow In fnc行(objKMF, "KMF", "")
            Assert.Equal("20240301,90000,10,3,103015",
                         String.Join(",", {"PDATE", "PTIME", "POINT", "POINTNOR", "KOSTIME"}.Select(Function(c) CStr(row(c)))))
        Next
    End Sub

    <Fact>
    Public Sub ポイント顧客でなくても有効期限は書く()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' MEIFLG 1 marks the customer as not collecting points, yet the expiry date must still be
        ' written.
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "MEIFLG", 1, "PDATE", 20240101, "PTIME", 100000, "POINT", 10, "YUKODATE", 20240601)
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        ' The expiry 20251231 replaces 20240601, while POINT stays 10 and PDATE stays 20240101.
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240202, 93000, 1, 10, 10, 55, 7, 20240202, 93500, 20251231))
        ' An expiry of 0 leaves 20251231 in place. After both calls the test expects HENDATE to be
        ' 20240202, the first call's date.
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240203, 93000, 1, 10, 10, 66, 7, 20240203, 93500, 0))
        objKMF.mtrnOracle.Commit()

        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 10")(0)
        Assert.Equal("20251231,10,20240101,20240202",
                     String.Join(",", {"YUKODATE", "POINT", "PDATE", "HENDATE"}.Select(Function(c) CStr(row(c)))))
    End Sub

    <Fact>
    Public Sub J02_DM項目の読込は顧客コードの最新の有効行_削除済みの行だけならFalse()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Customer 20 has a deleted row (CCD 20) and a live row (CCD 21); customer 40 has only a
        ' deleted row.
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "NM", "旧姓", "DELDATE", 20240101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 21, "NM", "別人", "ADDR1", "東京都", "DMFLG", 1, "TANTO", 4)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "NM", "削除", "DELDATE", 20240101)

        ' FncDM顧客_get takes the customer code from mudtKMF(0).mlngCD and fills the same record.
        objKMF.mudtKMF(0).mlngCD = 40
        Assert.False(objKMF.FncDM顧客_get())
        objKMF.mudtKMF(0).mlngCD = 20
        Assert.True(objKMF.FncDM顧客_get())
        ' The live row CCD 21 is read, not the deleted CCD 20, even though CCD 20 has the lower
        ' number.
        Assert.Equal(21, objKMF.mudtKMF(0).mlngCCD)
        Assert.Equal("別人", objKMF.mudtKMF(0).mstrNM)
        Assert.Equal("東京都", objKMF.mudtKMF(0).mstrADDR1)
        Assert.Equal(1, objKMF.mudtKMF(0).mintDMFLG)
        Assert.Equal(4, objKMF.mudtKMF(0).mintTANTO)
    End Sub

    <Fact>
    Public Sub 英字の入った郵便番号では店舗別顧客インデックスがFalse()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Adds the TENPO row for company 1, store 1, matching the defaults of psbKMF追加.
        psb行追加(objKMF, "TENPO", "KAISYA", 1, "CD", 1)
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "ZIPCD", "123-4567")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "ZIPCD", "12A-4567")
        Dim tbl As New DataTable
        ' Within the range up to 10, only "123-4567" is read. The hyphen is removed and the rest
        ' becomes the number 1234567.
        Assert.True(objKMF.FncKMF_DataTable_Get_A(tbl, 3, True, False, 1, 20, 0, 10))
        Assert.Equal(1234567D, CDec(tbl.Rows(0)("ZIPCD")))
        ' Widening the range to 99 takes in "12A-4567". Its conversion fails, so the whole call
        ' returns False and leaves the table empty.
        Assert.False(objKMF.FncKMF_DataTable_Get_A(tbl, 3, True, False, 1, 20, 0, 99))
        Assert.Equal(0, tbl.Rows.Count)
        Assert.Contains("TO_NUMBER(REPLACE(NVL(Y.ZIPCD,'0'),'-',''))", fncログ(objKMF))
    End Sub

    <Fact>
    Public Sub MYCARDの無いKMFではPOINTNORとMYCARDを読み書きしない()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Drops MYCARD from KMF to make a table without the option columns.
        Dim cmd As New OracleCommand With {.Connection = objKMF.mcnnMate, .CommandText = "ALTER TABLE KMF DROP COLUMN MYCARD"}
        cmd.ExecuteNonQuery()
        ' The check sees the missing column and reports False.
        Assert.False(objKMF.FncIsLideaOption())

        objKMF.mudtKMF(0).mintKAISYA = 1
        objKMF.mudtKMF(0).mlngCD = 10
        objKMF.mudtKMF(0).mlngCCD = 10
        objKMF.mudtKMF(0).mintPointNoR = 30
        ' The insert succeeds but writes no POINTNOR, so the stored value is NULL rather than 30.
        Assert.True(objKMF.fnc顧客_新規())
        Assert.True(IsDBNull(fnc行(objKMF, "KMF", "CCD = 10")(0)("POINTNOR")))

        objKMF.mudtKMF(0).mintPointNoR = 5
        objKMF.mudtKMF(0).mintMyCard = 6
        ' The read does not overwrite mintPointNoR or mintMyCard, so the values set just before
        ' survive.
        Assert.True(objKMF.fnc顧客_get())
        Assert.Equal(5, objKMF.mudtKMF(0).mintPointNoR)
        Assert.Equal(6, objKMF.mudtKMF(0).mintMyCard)
    End Sub

End Class
