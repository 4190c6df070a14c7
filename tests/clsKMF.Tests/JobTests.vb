''' <summary>
''' One test for each job of shared/JOBS.md, calling mclsKMF as a caller does.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub J01_顧客新規登録()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Both rows share CD 100 with different CCD values, and the count of 2 below needs both
        ' kept. The apostrophe in the name checks that quoted text reaches the column intact.
        For Each lngCCD As Long In {1001, 1002}
            objKMF.sub顧客_Clear_All()
            objKMF.mudtKMF(0).mintKAISYA = 1
            objKMF.mudtKMF(0).mlngCD = 100
            objKMF.mudtKMF(0).mlngCCD = lngCCD
            objKMF.mudtKMF(0).mstrNM = "O'Hara " & lngCCD
            ' The spaced program ID is expected back as SK0101 with the spaces gone.
            objKMF.mudtKMF(0).mstrPGMID = " SK0101 "
            objKMF.mudtKMF(0).mintPointNoR = 30
            objKMF.mudtKMF(0).mintMyCard = 2
            objKMF.mlngTANTO = 7
            Assert.True(objKMF.fnc顧客_新規())
        Next

        Assert.Equal(2, fnc行(objKMF, "KMF", "CD = 100").Length)
        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 1002")(0)
        Assert.Equal("O'Hara 1002", CStr(row("NM")))
        Assert.Equal("SK0101", CStr(row("PGMID")))
        Assert.Equal(30D, CDec(row("POINTNOR")))
        Assert.Equal(2D, CDec(row("MYCARD")))
        ' SETDATE must equal today as fnc今日 gives it, while HENDATE stays 0 on a new row.
        Assert.Equal(fnc今日(), CDec(row("SETDATE")))
        Assert.Equal(0D, CDec(row("HENDATE")))
        ' Contains searches the whole log, so the first pass's line (1001) must still be there
        ' after the second insert, with mlngTANTO 7 shown as 担当者.
        Assert.Contains("顧客ｺｰﾄﾞ:1001 を顧客マスターに新規登録しました。 担当者:7", fncログ(objKMF))
    End Sub

    <Fact>
    Public Sub J02_顧客の読込()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' CD 10 has an older CCD 10 marked deleted and a newer CCD 11. CD 20 carries the fields
        ' checked below, including the fraction in GENDO that must come back as Decimal 1500.5.
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "旧姓", "DELDATE", 20240101)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "新姓")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "NM", "別人", "KARUTE1", "カルテ", "POINTNOR", 5, "MYCARD", 1,
                   "GENDO", 1500.5)

        ' fnc顧客_get looks up by mudtKMF(0).mlngCD, and an unknown CD (99) gives False.
        objKMF.mudtKMF(0).mlngCD = 20
        Assert.True(objKMF.fnc顧客_get())
        Assert.Equal("別人", objKMF.mudtKMF(0).mstrNM)
        Assert.Equal("カルテ", objKMF.mudtKMF(0).mstrKARUTE1)
        Assert.Equal(5, objKMF.mudtKMF(0).mintPointNoR)
        Assert.Equal(1, objKMF.mudtKMF(0).mintMyCard)
        Assert.Equal(1500.5D, objKMF.mudtKMF(0).mdecGENDO)
        objKMF.mudtKMF(0).mlngCD = 99
        Assert.False(objKMF.fnc顧客_get())

        ' fnc顧客_get2 looks up by CCD instead and fills mlngCD from the row: CCD 11 gives CD 10.
        objKMF.mudtKMF(0).mlngCCD = 11
        Assert.True(objKMF.fnc顧客_get2())
        Assert.Equal(10, objKMF.mudtKMF(0).mlngCD)
        Assert.Equal("新姓", objKMF.mudtKMF(0).mstrNM)
        objKMF.mudtKMF(0).mlngCCD = 99
        Assert.False(objKMF.fnc顧客_get2())

        ' mlngCD is still 10 from the lookup above and mlngCCD is cleared to 0. The expected 11 is
        ' the higher of CD 10's two CCDs.
        objKMF.mudtKMF(0).mlngCCD = 0
        Assert.True(objKMF.fnc顧客_get_new_ccd_data())
        Assert.Equal(11, objKMF.mudtKMF(0).mlngCCD)

        ' The row is expected even though its DELDATE is set, with the old name 旧姓.
        Assert.True(objKMF.fncGetByCCD(10))
        Assert.Equal(10, objKMF.mudtKMF(0).mlngCD)
        Assert.Equal("旧姓", objKMF.mudtKMF(0).mstrNM)
    End Sub

    <Fact>
    Public Sub J03_顧客変更は有効な項目だけ()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "新姓", "TEL", "03-1111")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "NM", "別人")
        objKMF.mudtKMF(0).mlngCCD = 11
        ' Loaded first, so the fields not edited below hold their stored values.
        objKMF.fnc顧客_get2()

        objKMF.mudtKMF(0).mstrNM = "変更後"
        ' TEL changes in memory but its mbln有効 flag is not set, so the row must keep 03-1111. Only
        ' NM, flagged as 漢字名, is written.
        objKMF.mudtKMF(0).mstrTEL = "09-9999"
        objKMF.mudtKMF(0).mstrPGMID = "SK0202"
        objKMF.mbln有効(mclsKMF.KMFID.漢字名) = True
        objKMF.mlngTANTO = 8
        Assert.True(objKMF.fnc顧客_変更())

        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 11")(0)
        Assert.Equal("変更後", CStr(row("NM")))
        Assert.Equal("03-1111", CStr(row("TEL")))
        Assert.Equal("SK0202", CStr(row("PGMID")))
        ' Besides the flagged field, PGMID and today's HENDATE are expected on the changed row.
        ' CCD 20's name must stay 別人, so only CCD 11 is touched.
        Assert.Equal(fnc今日(), CDec(row("HENDATE")))
        Assert.Equal("別人", CStr(fnc行(objKMF, "KMF", "CCD = 20")(0)("NM")))
        Assert.Contains("顧客ｺｰﾄﾞ:11 を顧客マスターに変更登録しました。 担当者:8", fncログ(objKMF))
    End Sub

    <Fact>
    Public Sub J04_履歴行の消去()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20)
        objKMF.mudtKMF(0).mlngCCD = 10
        ' Fnc消去処理 runs inside mtrnOracle, which the test opens and commits itself.
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        Assert.True(objKMF.Fnc消去処理())
        objKMF.mtrnOracle.Commit()
        ' Only CCD 10 is gone. CD 10's other row, CCD 11, remains, so the deletion goes by CCD,
        ' not by CD.
        Assert.Equal("11,20", String.Join(",", fnc行(objKMF, "KMF", "").Select(Function(r) CStr(r("CCD")))))
    End Sub

    <Fact>
    Public Sub J05_顧客の点検()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "B", "NYUKAI", 20200101, "UDATE", 20230101, "DELDATE", 20230201)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "A", "NYUKAI", 20210101, "UDATE", 20220101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 30, "NM", "C", "DELDATE", 20240101)

        ' mlngCd 20 finds the row with CCD 30 although it has a DELDATE, and the name is C.
        objKMF.mlngCd = 20
        Assert.True(objKMF.fncKmf_Check())
        Assert.Equal("C", objKMF.mstrKmf_Name)

        ' For CD 10, the expected mlngCCd is 11, the highest CCD. mstrKmf_Name is B, the name on
        ' CCD 10, not A on CCD 11.
        objKMF.mlngCd = 10
        Assert.True(objKMF.fncKmf_Check_MAXCCD())
        Assert.Equal(11, objKMF.mlngCCd)
        Assert.Equal("B", objKMF.mstrKmf_Name)

        ' Here mlngCd 11 is matched against CCD, finding the row with CCD 11, whose name is A.
        objKMF.mlngCd = 11
        Assert.True(objKMF.fncKmf_Check2())
        Assert.Equal("A", objKMF.mstrKmf_Name)

        ' Expected 30, the highest CCD among all three rows.
        Assert.True(objKMF.FncKokyaku_Last_CD())
        Assert.Equal(30, objKMF.mlngCCd)

        ' Returns 10 and fills NYUKAI and UDATE from CCD 11 (20210101, 20220101), not from the
        ' deleted CCD 10 (20200101, 20230101).
        Assert.Equal(10, objKMF.FncSK2130_KMF_Check(10))
        Assert.Equal(20210101, objKMF.mudtKMF(0).mintNYUKAI)
        Assert.Equal(20220101, objKMF.mudtKMF(0).mintUDATE)
    End Sub

    <Fact>
    Public Sub J06_顧客インデックス()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "B")
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "A")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "NM", "C")
        ' This row belongs to KAISYA 2 and must be absent from every result below, which hold only
        ' CDs 10 and 20.
        psbKMF追加(objKMF, "KAISYA", 2, "CD", 30, "CCD", 30, "NM", "X")
        Dim tbl As New DataTable

        Assert.True(objKMF.fncSQL_DataTable_Index_Get(tbl))
        ' Index_Get gives one row per CCD (CD 10 twice). Index_Get_1 gives one row per CD, with CD
        ' 10's name B from CCD 10 rather than A. Index_Get2 puts the CCD values 10, 11, 20 in its
        ' CD column.
        Assert.Equal("10,10,20", fnc列(tbl, "CD"))
        Assert.True(objKMF.fncSQL_DataTable_Index_Get_1(tbl))
        Assert.Equal("10,20", fnc列(tbl, "CD"))
        Assert.Equal("B,C", fnc列(tbl, "NM"))
        Assert.True(objKMF.fncSQL_DataTable_Index_Get2(tbl))
        Assert.Equal("10,11,20", fnc列(tbl, "CD"))
        Dim tblCCD As New DataTable
        ' The range 11 to 20 applies to CCD, so CCD 10 falls out. GKAYKU carries each row's CD, 10
        ' for CCD 11.
        Assert.True(objKMF.FncKMF_DataTable_Get_CCD(tblCCD, 11, 20))
        Assert.Equal("10,20", fnc列(tblCCD, "GKAYKU"))
        Assert.Equal("A,C", fnc列(tblCCD, "NAME"))
    End Sub

    <Fact>
    Public Sub J07_ランク更新１()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' The rows differ in UDATE relative to the date 20240601 passed below, in NYUKAI, and in
        ' DELDATE (CCD 5).
        psbKMF追加(objKMF, "CD", 1, "CCD", 1, "RANK", 2, "UDATE", 20230101, "NYUKAI", 20220101, "POINT", 50)
        psbKMF追加(objKMF, "CD", 2, "CCD", 2, "RANK", 4, "UDATE", 20240601, "NYUKAI", 20220101, "POINT", 30)
        psbKMF追加(objKMF, "CD", 3, "CCD", 3, "RANK", 3, "UDATE", 20240601, "NYUKAI", 20240101)
        psbKMF追加(objKMF, "CD", 4, "CCD", 4, "RANK", 3, "UDATE", 20240501, "NYUKAI", 20220101)
        psbKMF追加(objKMF, "CD", 5, "CCD", 5, "RANK", 1, "UDATE", 20230101, "NYUKAI", 20220101, "DELDATE", 20240101)
        Dim tbl As New DataTable

        Assert.True(objKMF.FncKMF_Rank_Get(tbl, 20240601))
        ' Only CCD 1 to 3 are expected: CCD 4 (UDATE 20240501) and the deleted CCD 5 are absent.
        ' RANK and POINT differ from the stored ones (CCD 2 stores 4 and 30 but returns 2 and 0),
        ' so they are not copies of the columns.
        Assert.Equal("1:4:50,2:2:0,3:2:0", String.Join(",", tbl.Select("", "CCD").Select(Function(r) r("CCD") & ":" & r("RANK") & ":" & r("POINT"))))

        ' Both rank updates run in one transaction that the test commits.
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        objKMF.mlngCCd = 1
        Assert.True(objKMF.Fnc顧客ランク_UpDate(4))
        objKMF.mlngCCd = 2
        Assert.True(objKMF.Fnc顧客ランク_UpDate_A(2))
        objKMF.mtrnOracle.Commit()

        ' Fnc顧客ランク_UpDate(4) must set RANK 4, clear POINT to 0 and stamp PDATE with today.
        ' Fnc顧客ランク_UpDate_A(2) sets RANK 2 but keeps POINT 30 and writes PGMID SK1091. CCD 3 keeps
        ' RANK 3.
        Dim row1 As DataRow = fnc行(objKMF, "KMF", "CCD = 1")(0)
        Assert.Equal(4D, CDec(row1("RANK")))
        Assert.Equal(0D, CDec(row1("POINT")))
        Assert.Equal(fnc今日(), CDec(row1("PDATE")))
        Dim row2 As DataRow = fnc行(objKMF, "KMF", "CCD = 2")(0)
        Assert.Equal(2D, CDec(row2("RANK")))
        Assert.Equal(30D, CDec(row2("POINT")))
        Assert.Equal("SK1091", CStr(row2("PGMID")))
        Assert.Equal(3D, CDec(fnc行(objKMF, "KMF", "CCD = 3")(0)("RANK")))
    End Sub

    <Fact>
    Public Sub J08_ランク更新２()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "RANK", 1, "TANTO", 3, "POINT", 40)
        psbKMF追加(objKMF, "CD", 15, "CCD", 15, "DELDATE", 20240101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30)
        ' Each array is CCD, KUBN, BGYO, S_DATE, URKEI, DELDATE. For CCD 10, only 1000 plus 500
        ' makes the expected 1500. So the KUBN 11 row counts with KUBN 1, while the rows with KUBN
        ' 3, BGYO 1, S_DATE 20231231 or a DELDATE are left out.
        For Each obj As Integer() In {({10, 1, 0, 20240105, 1000, 0}), ({10, 11, 0, 20240110, 500, 0}),
                                     ({10, 3, 0, 20240110, 999, 0}), ({10, 1, 1, 20240110, 999, 0}),
                                     ({10, 1, 0, 20231231, 999, 0}), ({10, 1, 0, 20240115, 999, 20240120}),
                                     ({20, 2, 0, 20240120, 300, 0}), ({30, 1, 0, 20240101, 700, 0})}
            psb行追加(objKMF, "URTZM", "KAISYA", 1, "CCD", obj(0), "KUBN", obj(1), "BGYO", obj(2), "S_DATE", obj(3), "URKEI", obj(4), "DELDATE", obj(5))
        Next
        Dim tbl As New DataTable

        ' CCD 15 (deleted) and CCD 30 (beyond 20) are not expected, so CCD 30's 700 is also
        ' missing from the sales below.
        Assert.True(objKMF.Fnc顧客ランク２_ALLKMF_Get(tbl, 10, 20))
        Assert.Equal("10,20", fnc列(tbl, "CCD"))
        Dim tblURTZM As New DataTable
        Assert.True(objKMF.Fnc顧客ランク２_URTZM_Get(tblURTZM, 20240101, 20240131, 10, 20))
        Assert.Equal("10,20", fnc列(tblURTZM, "CCD"))
        Assert.Equal("1500,300", fnc列(tblURTZM, "URKEI"))

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        objKMF.mlngCCd = 10
        ' Expected to write RANK 5 and TANTO 9, clear POINT 40 to 0 and set PGMID SK1092.
        Assert.True(objKMF.Fnc顧客ランク２_UpDate(5, 9))
        objKMF.mtrnOracle.Commit()
        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 10")(0)
        Assert.Equal(5D, CDec(row("RANK")))
        Assert.Equal(9D, CDec(row("TANTO")))
        Assert.Equal(0D, CDec(row("POINT")))
        Assert.Equal("SK1092", CStr(row("PGMID")))
    End Sub

    <Fact>
    Public Sub J09_直近売掛締日()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Each array is KYAKU, KUBN, DKUBN, S_DATE, DELDATE.
        For Each obj As Integer() In {({10, 0, 100, 20240531, 0}), ({10, 0, 100, 20240630, 0}),
                                     ({10, 0, 100, 20240430, 0}), ({10, 0, 1, 20240610, 0}), ({10, 1, 100, 20240612, 0}),
                                     ({10, 0, 100, 20240605, 20240606}), ({20, 0, 100, 20240610, 0})}
            psb行追加(objKMF, "URTZT", "KAISYA", 1, "KYAKU", obj(0), "KUBN", obj(1), "DKUBN", obj(2), "S_DATE", obj(3), "DELDATE", obj(4))
        Next
        objKMF.mlngCd = 10
        ' For customer 10 and 20240615, the expected 20240531 beats the older 20240430. It leaves
        ' out 20240630 (later), 20240610 (DKUBN 1), 20240612 (KUBN 1) and 20240605 (deleted).
        ' Customer 30 has no rows and gets 0.
        Assert.Equal(20240531, objKMF.Fnc直近売掛締日取得(20240615))
        objKMF.mlngCd = 30
        Assert.Equal(0, objKMF.Fnc直近売掛締日取得(20240615))
    End Sub

    <Fact>
    Public Sub J10_送信顧客ファイルの複写_削除対象_削除()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "旧")
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "新")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20)
        ' An SKMF row with CCD 9 already exists for CD 10. After code 1 it is gone, and CCD 10 and
        ' 11 appear with DELFLAG 0 and their KMF names, so the copy replaces CD 10's rows. CD 20's
        ' row survives every step.
        psb行追加(objKMF, "SKMF", "KAISYA", 1, "CD", 10, "CCD", 9, "DELFLAG", 0)
        psb行追加(objKMF, "SKMF", "KAISYA", 1, "CD", 20, "CCD", 20, "DELFLAG", 0)

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        objKMF.mudtKMF(0).mlngCD = 10
        Assert.True(objKMF.Fnc送信顧客ファイル処理(1))
        objKMF.mtrnOracle.Commit()
        Assert.Equal("10:0:旧,11:0:新", String.Join(",", fnc行(objKMF, "SKMF", "CD = 10").Select(Function(r) r("CCD") & ":" & r("DELFLAG") & ":" & r("NM"))))

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        ' Code 3 sets DELFLAG 1 on CD 10's rows only, and CD 20 stays 0.
        Assert.True(objKMF.Fnc送信顧客ファイル処理(3))
        objKMF.mtrnOracle.Commit()
        Assert.Equal("10:1,11:1,20:0", String.Join(",", fnc行(objKMF, "SKMF", "").Select(Function(r) r("CCD") & ":" & r("DELFLAG"))))

        ' Code 4 removes CD 10's rows. The test sets mlngCd only here, having used
        ' mudtKMF(0).mlngCD for codes 1 and 3.
        objKMF.mlngCd = 10
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        Assert.True(objKMF.Fnc送信顧客ファイル処理(4))
        objKMF.mtrnOracle.Commit()
        Assert.Equal("20", String.Join(",", fnc行(objKMF, "SKMF", "").Select(Function(r) CStr(r("CCD")))))
    End Sub

    <Fact>
    Public Sub J10_送信顧客ファイル_履歴１行の複写と取消()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "NM", "新")

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        objKMF.mlngCCd = 11
        ' The _CCD form copies only the row named by mlngCCd, so SKMF holds CCD 11 without CCD 10.
        Assert.True(objKMF.Fnc送信顧客ファイル処理_CCD(1))
        objKMF.mtrnOracle.Commit()
        Assert.Equal("11:新", String.Join(",", fnc行(objKMF, "SKMF", "").Select(Function(r) r("CCD") & ":" & r("NM"))))

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        objKMF.mlngCd = 10
        Assert.True(objKMF.Fnc送信顧客ファイル処理(4))
        ' Rolling back instead of committing undoes code 4's deletion, leaving the one copied row.
        objKMF.mtrnOracle.Rollback()
        Assert.Single(fnc行(objKMF, "SKMF", ""))

        ' After the rollback, code 2 is expected to report False.
        Assert.False(objKMF.Fnc送信顧客ファイル処理(2))
    End Sub

    <Fact>
    Public Sub J11_店舗別の会員数と新規会員数()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "TENPO", 1, "NYUKAI", 20240201)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "TENPO", 1, "NYUKAI", 20240301)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "TENPO", 2, "NYUKAI", 20240501)
        ' CD 30 is deleted, CD 40 is in store 3 outside StartTenpo–EndTenpo, CD 50 joins after
        ' EndDate, and CD 60 and 70 joined before StartDate.
        psbKMF追加(objKMF, "CD", 30, "CCD", 30, "TENPO", 1, "NYUKAI", 20230101, "DELDATE", 20231201)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "TENPO", 3, "NYUKAI", 20240101)
        psbKMF追加(objKMF, "CD", 50, "CCD", 50, "TENPO", 1, "NYUKAI", 20250101)
        psbKMF追加(objKMF, "CD", 60, "CCD", 60, "TENPO", 1, "NYUKAI", 20230701)
        psbKMF追加(objKMF, "CD", 70, "CCD", 70, "TENPO", 1, "NYUKAI", 20220101)
        objKMF.StartTenpo = 1
        objKMF.EndTenpo = 2
        objKMF.StartDate = 20240101
        objKMF.EndDate = 20241231
        Dim tbl As New DataTable

        Assert.True(objKMF.fncSQL_Get_MemberCount(tbl))
        ' Store 3 never appears, and store 2 counts its only customer, CD 20, in both totals.
        Assert.Equal("1:3,2:1", String.Join(",", tbl.Select("", "TENPO").Select(Function(r) r("TENPO") & ":" & r("MEMSUU"))))
        Assert.True(objKMF.fncSQL_Get_NewMember(tbl))
        Assert.Equal("1:2,2:1", String.Join(",", tbl.Select("", "TENPO").Select(Function(r) r("TENPO") & ":" & r("MEMSUU"))))
    End Sub

    <Fact>
    Public Sub J12_エディション判定()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' Against the database fncKMF作成 prepares, the check returns True and also sets gblnLidea.
        Assert.True(objKMF.FncIsLideaOption())
        Assert.True(objKMF.gblnLidea)
    End Sub

    <Fact>
    Public Sub J13_店舗別顧客インデックス()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' TENPO rows for KAISYA 1 are stores 1, 2 and 30. Store 1 under KAISYA 2 belongs to
        ' another company.
        For Each obj As Integer() In {({1, 1}), ({1, 2}), ({1, 30}), ({2, 1})}
            psb行追加(objKMF, "TENPO", "KAISYA", obj(0), "CD", obj(1))
        Next
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "ZIPCD", "123-4567")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "ZIPCD", "7654321")
        psbKMF追加(objKMF, "CD", 20, "CCD", 21, "ZIPCD", "7654321")
        Dim tbl As New DataTable

        Assert.True(objKMF.FncKMF_DataTable_Get(tbl, True, True, 1, 20))
        ' Stores 1 and 2 each list every KMF row (CD 20 twice, for CCD 20 and 21), and store 30
        ' does not appear. The extra group 99999 lists each CD once.
        Assert.Equal("1:10,1:20,1:20,2:10,2:20,2:20,99999:10,99999:20",
                     String.Join(",", tbl.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & ":" & r("KMF"))))
        Dim tblA As New DataTable
        Assert.True(objKMF.FncKMF_DataTable_Get_A(tblA, 3, True, True, 1, 20, 10, 21))
        ' ZIPCD 123-4567 comes back as 1234567 without the hyphen. Each store lists each KYAKU
        ' once, so CCD 21 adds no row.
        Assert.Equal("1:1234567:10,1:7654321:20,2:1234567:10,2:7654321:20,99999:1234567:10,99999:7654321:20",
                     String.Join(",", tblA.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & ":" & r("ZIPCD") & ":" & r("KYAKU"))))
    End Sub

    <Fact>
    Public Sub J14_呼出し元の照会と更新()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "NM", "A")
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "NM", "B")
        psbKMF追加(objKMF, "KAISYA", 2, "CD", 30, "CCD", 30, "NM", "C")

        ' Runs the caller's SELECT and leaves the rows in mDBTable. The KAISYA 2 row is filtered
        ' out by the statement itself.
        Assert.True(objKMF.fncSQL_DataTable_EXEC("SELECT CD, NM FROM KMF WHERE KAISYA = 1 ORDER BY CD"))
        Assert.Equal("A,B", fnc列(objKMF.mDBTable, "NM"))

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        ' Runs inside mtrnOracle without committing. The test's Commit makes the change visible,
        ' and only CCD 10 changes.
        Assert.True(objKMF.FncSQL_write_Exec_No("UPDATE KMF SET NM = '更新' WHERE KAISYA = 1 AND CCD = 10"))
        objKMF.mtrnOracle.Commit()
        Assert.Equal("更新,B,C", String.Join(",", fnc行(objKMF, "KMF", "").Select(Function(r) CStr(r("NM")))))
    End Sub

    <Fact>
    Public Sub J15_お誕生日リスト()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' MAIN 90 names CHIKU 1 as 北区. MAIN 91 SUB 2 has a name but must not be used for CHIKU 2.
        psb行追加(objKMF, "SNAME", "KAISYA", 1, "MAIN", 90, "SUB", 1, "NM", "北区")
        psb行追加(objKMF, "SNAME", "KAISYA", 1, "MAIN", 91, "SUB", 2, "NM", "別区分")
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "TENPO", 1, "CHIKU", 1, "TYMD", 19850712)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "TENPO", 2, "CHIKU", 2, "TYMD", 19900705)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30, "TENPO", 1, "CHIKU", 1, "TYMD", 19851212)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "TENPO", 9, "CHIKU", 1, "TYMD", 19800701)
        psbKMF追加(objKMF, "CD", 50, "CCD", 50, "TENPO", 1, "CHIKU", 1, "TYMD", 0)
        Dim tbl As New DataTable

        ' With stores 1–5, areas 0–99 and month 7, CD 10 (12 July) and CD 20 (5 July) are
        ' expected. CD 30 is December, CD 40 is store 9, and CD 50 has TYMD 0.
        Assert.True(objKMF.fncSQL_お誕生日ﾘｽﾄ(1, 5, 0, 99, 7, tbl))
        ' CD 20's area 2 has no MAIN 90 name, so its CHIKU_NM is blank after Trim.
        Assert.Equal("10:北区,20:", String.Join(",", tbl.Select("", "KYAKU").Select(Function(r) r("KYAKU") & ":" & CStr(r("CHIKU_NM")).Trim())))
    End Sub

    <Fact>
    Public Sub J16_休眠リスト()
        Dim objKMF As mclsKMF = fncKMF作成()
        psb行追加(objKMF, "SNAME", "KAISYA", 1, "MAIN", 90, "SUB", 1, "NM", "北区")
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "TENPO", 1, "CHIKU", 1, "UDATE", 20230101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "TENPO", 1, "CHIKU", 2, "UDATE", 0)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30, "TENPO", 1, "CHIKU", 1, "UDATE", 20240601)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "TENPO", 1, "CHIKU", 120, "UDATE", 20230101)
        Dim tbl As New DataTable

        ' With cutoff 20231231, CD 30 (UDATE 20240601) is later and CD 40's CHIKU 120 is outside
        ' 0–99. UDATE 0 (CD 20) counts as dormant, and with no area name CD 20's CHIKU_NM is 0,
        ' not blank as in J15.
        Assert.True(objKMF.fncSQL_休眠ﾘｽﾄ(1, 5, 0, 99, 20231231, tbl))
        Assert.Equal("10:北区,20:0", String.Join(",", tbl.Select("", "KYAKU_CD").Select(Function(r) r("KYAKU_CD") & ":" & r("CHIKU_NM"))))
    End Sub

    <Fact>
    Public Sub J17_取引日付とポイントの更新()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "UDATE", 20240101, "PDATE", 20240101, "PTIME", 100000, "POINT", 10)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "UDATE", 20240101, "PDATE", 20240101, "PTIME", 100000, "POINT", 10)
        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()

        ' Calls with first argument 0 set UDATE; calls with 28 set PDATE, PTIME and POINT. The
        ' 11-argument form also carries POINTNOR and YUKODATE (7 and 20250101 in the second call);
        ' the 9-argument form does not.
        Assert.True(objKMF.Fnc取引日付_Syori(0, 20240201, 0, 1, 10, 10, 0, 0, 20240201, 120000, 0))
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240202, 93000, 1, 10, 10, 55, 7, 20240202, 93500, 20250101))
        Assert.True(objKMF.Fnc取引日付_Syori(28, 20240203, 80000, 1, 10, 11, 66, 20240203, 81000))
        Assert.True(objKMF.Fnc取引日付_Syori(0, 20240204, 0, 1, 10, 11, 0, 20240204, 1))
        objKMF.mtrnOracle.Commit()

        Dim row10 As DataRow = fnc行(objKMF, "KMF", "CCD = 10")(0)
        ' CCD 10 keeps UDATE 20240201 from the first call although the second passes 20240202.
        ' HENDATE and KOSTIME come from the later call (20240202, 93500), replacing 20240201 and
        ' 120000.
        Assert.Equal("20240201,20240202,93000,55,7,20250101,20240202,93500",
                     String.Join(",", {"UDATE", "PDATE", "PTIME", "POINT", "POINTNOR", "YUKODATE", "HENDATE", "KOSTIME"}.Select(Function(c) CStr(row10(c)))))
        Dim row11 As DataRow = fnc行(objKMF, "KMF", "CCD = 11")(0)
        ' CCD 11 takes PDATE, PTIME and POINT from the third call (20240203, 80000, 66), and the
        ' fourth call's point 0 does not overwrite 66. UDATE, HENDATE and KOSTIME come from the
        ' fourth call (20240204, 20240204, 1).
        Assert.Equal("20240204,20240203,80000,66,20240204,1",
                     String.Join(",", {"UDATE", "PDATE", "PTIME", "POINT", "HENDATE", "KOSTIME"}.Select(Function(c) CStr(row11(c)))))
    End Sub

    <Fact>
    Public Sub J18_売掛得意先と締日()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' CD 101 points to 100 through UOYACD, CD 102 has KAKFLG 1, and CD 103 has KYAKUKUBN 9,
        ' outside the range 1–2 passed below.
        psbKMF追加(objKMF, "CD", 100, "CCD", 100, "SIME1", 20, "KYAKUKUBN", 1)
        psbKMF追加(objKMF, "CD", 101, "CCD", 101, "UOYACD", 100, "SIME1", 25, "KYAKUKUBN", 1)
        psbKMF追加(objKMF, "CD", 102, "CCD", 102, "KAKFLG", 1, "SIME1", 31, "KYAKUKUBN", 1)
        psbKMF追加(objKMF, "CD", 103, "CCD", 103, "SIME1", 31, "KYAKUKUBN", 9)
        psbKMF追加(objKMF, "CD", 104, "CCD", 104, "SIME1", 10, "SIME2", 5, "KYAKUKUBN", 2)
        Dim tbl As New DataTable

        Assert.True(objKMF.Fnc顧客売掛範囲取得(tbl, 100, 104, 1, 2))
        ' One row per TOKUI is expected: 100 with SIME1 25, the value stored on CD 101, and 104
        ' with both closing days. CDs 101, 102 and 103 have no row of their own.
        Assert.Equal("100:25:0,104:10:5", String.Join(",", tbl.Rows.Cast(Of DataRow).Select(Function(r) r("TOKUI") & ":" & r("SIME1") & ":" & r("SIME2"))))
        Assert.True(objKMF.Fnc顧客売掛範囲取得_CCD(tbl, 100, 100, 1, 2))
        ' The _CCD form for 100 to 100 gives 100's own SIME1 of 20.
        Assert.Equal("100:20:0", String.Join(",", tbl.Rows.Cast(Of DataRow).Select(Function(r) r("TOKUI") & ":" & r("SIME1") & ":" & r("SIME2"))))
    End Sub

    <Fact>
    Public Sub J19_年齢別売上報告書の誕生日()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 9, "TENPO", 3, "TYMD", 19700303)
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "TENPO", 2, "TYMD", 19800101, "DELDATE", 20231201)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "TENPO", 2, "TYMD", 19800202)

        ' For store 2 and CD 10, the period 2023–2024 yields 19800101 from the deleted CCD 10.
        ' From 20240101 it yields 0, although CCD 11 in store 2 holds 19800202. The _New form
        ' yields 19700303 from CCD 9, whose TENPO is 3.
        Assert.Equal(19800101, objKMF.fncSQL_年齢別売上報告書(2, 10, 20230101, 20241231))
        Assert.Equal(0, objKMF.fncSQL_年齢別売上報告書(2, 10, 20240101, 20241231))
        Assert.Equal(19700303, objKMF.fncSQL_年齢別売上報告書_New(2, 10, 20240101, 20241231))
    End Sub

    <Fact>
    Public Sub J20_店別月別顧客()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "TENPO", 1, "NYUKAI", 20200101)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "TENPO", 2, "NYUKAI", 20200101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "TENPO", 3, "NYUKAI", 20200101)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30, "TENPO", 2, "NYUKAI", 20200101, "DELDATE", 20231201)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "TENPO", 2, "NYUKAI", 20250101)
        psbKMF追加(objKMF, "CD", 50, "CCD", 50, "TENPO", 2, "NYUKAI", 20240301, "TYMD", 19900101, "CHIKU", 3)
        Dim tbl As New DataTable

        Assert.True(objKMF.Fnc店別月別顧客取得(tbl, 1, 2, 20240101, 20241231))
        ' CD 10 appears once, with TENPO 1, although its CCD 11 is in store 2. CD 20 (store 3), CD
        ' 30 (deleted) and CD 40 (joined 2025) are absent, and TYMD and CHIKU not given come back
        ' as 0.
        Assert.Equal("1:10:0:0,2:50:19900101:3", String.Join(",", tbl.Select("", "KYAKU").Select(Function(r) r("TENPO") & ":" & r("KYAKU") & ":" & r("TYMD") & ":" & r("CHIKU"))))
    End Sub

    <Fact>
    Public Sub J21_締日の位置()
        Dim objKMF As mclsKMF = fncKMF作成()
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "SIME1", 10, "SIME2", 25, "SIME3", 31, "SIME4", 5)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "SIME1", 15)
        objKMF.mudtKMF(0).mlngCD = 10
        ' CD 10's SIME1 to SIME4 are 10, 25, 31 and 5, so 25 sits in position 2. 15, only CD 20's
        ' SIME1, gives 0.
        Assert.Equal(2, objKMF.Fnc締日のチェック(25))
        Assert.Equal(0, objKMF.Fnc締日のチェック(15))
    End Sub

    <Fact>
    Public Sub J22_集計フラグの設定と解除()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' KIKAMF gives each (TENPO, CD) pair an ENDDATE, and KIKATR links the pairs to customer
        ' codes: (1,1) to 10 and 40, (1,2) to 20, (2,3) to 30.
        For Each obj As Integer() In {({1, 1, 20240630}), ({1, 2, 20240731}), ({2, 3, 20240531})}
            psb行追加(objKMF, "KIKAMF", "KAISYA", 1, "TENPO", obj(0), "CD", obj(1), "ENDDATE", obj(2))
        Next
        For Each obj As Integer() In {({1, 1, 10}), ({1, 2, 20}), ({2, 3, 30}), ({1, 1, 40})}
            psb行追加(objKMF, "KIKATR", "KAISYA", 1, "TENPO", obj(0), "CD", obj(1), "CODE", obj(2))
        Next
        psbKMF追加(objKMF, "CD", 10, "CCD", 10)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "MEIFLG", 1, "DELDATE", 20240101)
        psbKMF追加(objKMF, "CD", 50, "CCD", 50, "MEIFLG", 1)

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        Assert.True(objKMF.FncUpdateMeiflgByKikaTr(20240601, "SK4240"))
        objKMF.mtrnOracle.Commit()
        ' With 20240601, only CCD 10 is newly flagged: its pair ends 20240630, while 20's ends
        ' 20240731 and 30's ends 20240531. The deleted CD 40 and CD 50, already 1, keep MEIFLG 1.
        Assert.Equal("10:1,20:0,30:0,40:1,50:1", String.Join(",", fnc行(objKMF, "KMF", "").Select(Function(r) r("CCD") & ":" & r("MEIFLG"))))
        Dim row As DataRow = fnc行(objKMF, "KMF", "CCD = 10")(0)
        Assert.Equal("SK4240", CStr(row("PGMID")))
        Assert.Equal(fnc今日(), CDec(row("HENDATE")))

        objKMF.mtrnOracle = objKMF.mcnnMate.BeginTransaction()
        Assert.True(objKMF.FncUpdateMeiflgAllClear("SK4241"))
        objKMF.mtrnOracle.Commit()
        ' The clear resets every flag except the one on the deleted CD 40, and writes the new
        ' PGMID on CD 50.
        Assert.Equal("10:0,20:0,30:0,40:1,50:0", String.Join(",", fnc行(objKMF, "KMF", "").Select(Function(r) r("CCD") & ":" & r("MEIFLG"))))
        Assert.Equal("SK4241", CStr(fnc行(objKMF, "KMF", "CCD = 50")(0)("PGMID")))
    End Sub

    <Fact>
    Public Sub J23_登録顧客数と有効顧客数()
        Dim objKMF As mclsKMF = fncKMF作成()
        ' The rows differ one condition at a time: CCD 11 with UDATE in 2023, CD 20 in CHIKU 9, CD
        ' 30 deleted, CD 40 joined in 2025, and CD 50 with no UDATE.
        psbKMF追加(objKMF, "CD", 10, "CCD", 10, "CHIKU", 1, "NYUKAI", 20200101, "UDATE", 20240301)
        psbKMF追加(objKMF, "CD", 10, "CCD", 11, "CHIKU", 2, "NYUKAI", 20200101, "UDATE", 20230101)
        psbKMF追加(objKMF, "CD", 20, "CCD", 20, "CHIKU", 9, "NYUKAI", 20200101, "UDATE", 20240301)
        psbKMF追加(objKMF, "CD", 30, "CCD", 30, "CHIKU", 1, "NYUKAI", 20200101, "UDATE", 20240301, "DELDATE", 20231201)
        psbKMF追加(objKMF, "CD", 40, "CCD", 40, "CHIKU", 1, "NYUKAI", 20250101)
        psbKMF追加(objKMF, "CD", 50, "CCD", 50, "CHIKU", 3, "NYUKAI", 20240101)

        ' For 2024 and areas 1–5, the test expects 2 registered customers and 1 active one.
        Assert.Equal(2, objKMF.Fnc登録顧客数(20240101, 20241231, 1, 5))
        Assert.Equal(1, objKMF.Fnc有効顧客数(20240101, 20241231, 1, 5))
    End Sub

End Class
