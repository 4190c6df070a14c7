' Reads and writes the Oracle customer master table KMF for one company at a time. All methods
' share one connection, one command object and one data reader. Keys go in, and single-row results
' come out, through the selector fields mintKaisya, mlngCd and mlngCCd and through the one-element
' record array mudtKMF(0); callers set these before a call and read them afterwards. Single-row
' reads go through fncSQL_Read_Exec or fncSQL_Read, which leave drdMate open for the calling
' method to read and close. List queries load a DataTable instead. Inserts and field-by-field
' updates commit in a transaction they open themselves; most other writes join the caller's
' mtrnOracle and roll it back on error. A companion SKMF object receives the same connection and
' transaction so it can mirror KMF rows.
Option Strict Off
Option Explicit On

Imports clsCommDB.mclsCommDB
Imports clsSKMF.mclsSKMF
Imports System.Data.OracleClient

''' <summary>
''' The methods share mcmdMate and drdMate, so calls must run one after another. A reader left open
''' by a single-row read must be closed before the next statement executes on the same command.
''' Transaction and parameter settings made on mcmdMate by one method remain visible to the next.
''' </summary>
Public Class mclsKMF

    ''' <summary>
    ''' One customer history row. Field names follow the KMF column names with a type prefix. Every
    ''' method in the class uses only element 0 of mudtKMF, so this structure acts as the
    ''' current-customer buffer for reads, inserts, changes and the log lines written after commits.
    ''' </summary>
    Public Structure Data
        Dim mintKAISYA As Integer
        Dim mlngCD As Long
        Dim mlngCCD As Long
        Dim mstrNM As String
        Dim mstrKANA As String
        Dim mstrTEL As String
        Dim mstrKEITAI As String
        Dim mstrFAX As String
        Dim mstrMAIL As String
        Dim mstrMAIL1 As String
        Dim mstrZIPCD As String
        Dim mstrADDR1 As String
        Dim mstrADDR2 As String
        Dim mstrADDR3 As String
        Dim mlngOYACD As Long
        Dim mintTENPO As Integer
        Dim mintTANTO As Integer
        Dim mlngSYOKAISYA As Long
        Dim mintNYUKAI As Integer
        Dim mintSEX As Integer
        Dim mintMARR As Integer
        Dim mintTYMD As Integer
        Dim mintSYKGYO As Integer
        Dim mintCHIKU As Integer
        Dim mintRANK As Integer
        Dim mintSKUBN1 As Integer
        Dim mintSKUBN2 As Integer
        Dim mintSKUBN3 As Integer
        Dim mintSKUBN4 As Integer
        Dim mintSKUBN5 As Integer
        Dim mintSKUBN6 As Integer
        Dim mintMEIFLG As Integer
        Dim mintDMFLG As Integer
        Dim mintMAILFLG As Integer
        Dim mintBKKUBN As Integer
        Dim mintKAKFLG As Integer
        Dim mlngUOYACD As Long
        Dim mdecGENDO As Decimal
        Dim mintSIME1 As Integer
        Dim mintSITE1 As Integer
        Dim mintSIME2 As Integer
        Dim mintSITE2 As Integer
        Dim mintSIME3 As Integer
        Dim mintSITE3 As Integer
        Dim mintSIME4 As Integer
        Dim mintSITE4 As Integer
        Dim mintSIME5 As Integer
        Dim mintSITE5 As Integer
        Dim mintKYAKUKUBN As Integer
        Dim mintUDATE As Integer
        Dim mintPDATE As Integer
        Dim mintPOINT As Integer
        Dim mstrMEMO As String
        Dim mintSETDATE As Integer
        Dim mintHENDATE As Integer
        Dim mintDELDATE As Integer
        Dim mintKOSDATE As Integer
        Dim mintKOSTIME As Integer
        Dim mintTNMTNO As Integer
        Dim mstrPGMID As String
        Dim mintPTIME As Integer
        Dim mintPRANK As Integer
        Dim mintYukoDate As Integer
        Dim mintPointNoR As Integer
        Dim mintMyCard As Integer
        Dim mstrKARUTE1 As String
        Dim mstrKARUTE2 As String
        Dim mstrKARUTE3 As String
        Dim mstrKARUTE4 As String
        Dim mstrKARUTE5 As String
        Dim mstrKARUTE6 As String
        Dim mstrKARUTE7 As String
        Dim mstrKARUTE8 As String
        Dim mstrKARUTE9 As String
        Dim mstrKARUTE10 As String
        Dim mstrKARUTE11 As String
        Dim mstrKARUTE12 As String
    End Structure

#Region "  顧客のフィールド一覧  "
    ''' <summary>
    ''' Index values into mbln有効. fnc顧客_変更 writes a column only when the flag at that column's enum
    ''' value is True. Values 58 and 59 are not assigned, and 登録日 (60) is not consulted by the
    ''' update builder. The KARUTE entries sit at 61 to 72, which is why fnc顧客_変更 checks the array's
    ''' upper bound against 60 before reading those flags.
    ''' </summary>
    Enum KMFID
        会社コード = 1
        顧客コード = 2
        履歴コード = 3
        漢字名 = 4
        仮名名 = 5
        電話番号 = 6
        携帯番号 = 7
        ＦＡＸ番号 = 8
        メール = 9
        メール１ = 10
        郵便番号 = 11
        住所１ = 12
        住所２ = 13
        住所３ = 14
        親番号 = 15
        加入店舗 = 16
        担当者 = 17
        紹介者 = 18
        入会日 = 19
        性別 = 20
        結婚 = 21
        誕生日 = 22
        職業 = 23
        地区 = 24
        ランク = 25
        自由区分１ = 26
        自由区分２ = 27
        自由区分３ = 28
        自由区分４ = 29
        自由区分５ = 30
        自由区分６ = 31
        集計フラグ = 32
        ＤＭフラグ = 33
        メールフラグ = 34
        売価区分 = 35
        売掛フラグ = 36
        売掛親コード = 37
        限度額 = 38
        締日１ = 39
        サイト１ = 40
        締日２ = 41
        サイト２ = 42
        締日３ = 43
        サイト３ = 44
        締日４ = 45
        サイト４ = 46
        得意先区分 = 47
        最終売上日 = 48
        ポイント日 = 49
        ポイント = 50
        備考 = 51
        ポイント時間 = 52
        削除日付 = 53
        ポイントランク = 54
        有効期限 = 55
        預りポイント = 56
        ご利用カード = 57
        登録日 = 60
        KARUTE1 = 61
        KARUTE2 = 62
        KARUTE3 = 63
        KARUTE4 = 64
        KARUTE5 = 65
        KARUTE6 = 66
        KARUTE7 = 67
        KARUTE8 = 68
        KARUTE9 = 69
        KARUTE10 = 70
        KARUTE11 = 71
        KARUTE12 = 72
    End Enum
#End Region

    ''' <summary>
    ''' Connection used by every statement in this class. Fnc送信顧客ファイル処理 and its _CCD twin copy it
    ''' into mobjSKMF so both objects work on the same session. Nothing in this class opens or
    ''' closes it, so the caller must have it open before any method runs.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Current transaction. FncSQL_write_Exec_No and FncSql_write_Exec取引更新 attach their command to
    ''' it and roll it back on error, so the caller must begin it before those paths run. fnc更新SQL実行
    ''' overwrites this field with a transaction it opens itself. fncSQL_Read with blnInsideTrans
    ''' and FncIsLideaOption also read inside it.
    ''' </summary>
    Public mtrnOracle As OracleTransaction
    '■■■ 20141017 ▼▼▼　Point制
    Public mobjcommDB As New clsCommDB.mclsCommDB()
    '■■■ 20141017 ▲▲▲　Point制

    Public mobjSKMF As New clsSKMF.mclsSKMF
    ''' <summary>
    ''' Company code used by the list queries, the rank updates and the selector-based checks.
    ''' Methods that read their keys from mudtKMF(0) ignore it, so which of the two a method uses
    ''' has to be checked per method.
    ''' </summary>
    Public mintKaisya As Integer
    ''' <summary>
    ''' Customer code selector used by fncKmf_Check, fncKmf_Check_MAXCCD, Fnc直近売掛締日取得 and send mode
    ''' 4. fncKmf_Check2 compares this same value with the CCD column instead.
    ''' </summary>
    Public mlngCd As Long
    ''' <summary>
    ''' History code selector. The three rank updaters and the _CCD send copy use it to pick their
    ''' target row. FncKokyaku_Last_CD and fncKmf_Check_MAXCCD write their result into it, so a
    ''' later update aims at whatever the last lookup left here.
    ''' </summary>
    Public mlngCCd As Long
    ''' <summary>
    ''' Name found by the fncKmf_Check family. Each of those methods blanks it before querying, so a
    ''' miss leaves it blank rather than holding the previous customer's name.
    ''' </summary>
    Public mstrKmf_Name As String

    ''' <summary>
    ''' Table filled by fncSQL_DataTable_EXEC. FncKMF_Rank_Get hands this same instance back to its
    ''' caller. A later call to either method therefore clears and refills the table the caller is
    ''' still holding.
    ''' </summary>
    Public mDBTable As New DataTable

#Region "■■■ 変更履歴"

    ''' <summary>
    ''' One command object reused for every statement. Its Transaction and Parameters properties
    ''' keep their values between calls. This is why methods that bind :PGMID clear Parameters in a
    ''' Finally block before any later statement runs.
    ''' </summary>
    Private mcmdMate As OracleCommand = New OracleClient.OracleCommand
    ''' <summary>
    ''' Reader shared by the read methods. Only one may be open at a time on this command, so each
    ''' method closes it when done. fncSQL_Read_Exec and fncSQL_Read deliberately leave it open so
    ''' their callers can read it first.
    ''' </summary>
    Private drdMate As OracleClient.OracleDataReader
    ''' <summary>
    ''' Program id passed to the error logger as the source name. It is separate from the PGMID
    ''' value written into KMF rows, which comes from the struct or from an argument.
    ''' </summary>
    Private Const mstrPGMID As String = "clsKMF"

    ''' <summary>
    ''' Mode codes. fnc更新SQL実行 uses them to choose the log message, and Fnc送信顧客ファイル処理 uses them to
    ''' choose the SKMF action. Mode 4 in that dispatcher has no named constant.
    ''' </summary>
    Private Const 新規 As Integer = 1
    Private Const 変更 As Integer = 2
    Private Const 削除 As Integer = 3

    ''' <summary>
    ''' Set by the ten-argument Fnc取引日付_Syori when its time argument is negative. Fnc取引更新 then
    ''' leaves POINT untouched while still writing the point date and time. The value persists on
    ''' the object until the next such call.
    ''' </summary>
    Private mblnPoint更新禁止 As Boolean = False
#End Region
#Region "■■■ Metod Name    FncDM顧客_get                    "
    '***********************************************************************************************
    '顧客マスターから、データを取得
    '   引数１    :戻り値   :前画面からパラメータで引き継がれてたか
    '***********************************************************************************************
    Public Function FncDM顧客_get() As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Fetches the newest live history row (DELDATE 0, highest CCD first) for mudtKMF(0)'s
        ' company and customer code. It copies that row's history code, name, address, DM flag,
        ' store and staff into mudtKMF(0). All other fields of mudtKMF(0) keep whatever they held,
        ' so call sub顧客_Clear_All first if stale values would matter.
        Dim pstrSQL As String = ""                          'SQL作成域


        pfncRet = False

        pstrSQL = " SELECT "
        ' Every column is wrapped in NVL, so the CLng, CStr and CInt conversions below never meet
        ' DBNull. Text columns default to a single space and numbers default to 0.
        pstrSQL = pstrSQL & "  NVL(CCD       ,0   ) AS CCD "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(NM        ,' ' ) AS NM "                         '文字列　：　NM        (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(ZIPCD     ,' ' ) AS ZIPCD "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR1     ,' ' ) AS ADDR1 "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR2     ,' ' ) AS ADDR2 "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR3     ,' ' ) AS ADDR3 "                         '文字列　：　

        pstrSQL = pstrSQL & " ,NVL(DMFLG     ,0   ) AS DMFLG "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TENPO     ,0   ) AS TENPO "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TANTO     ,0   ) AS TANTO "                         '数値　　：　

        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        ' The keys come from mudtKMF(0), not from mintKaisya or mlngCd, so the caller must load
        ' mintKAISYA and mlngCD into the record first.
        pstrSQL = pstrSQL & "       KAISYA  = " & mudtKMF(0).mintKAISYA
        pstrSQL = pstrSQL & "    AND CD      = " & mudtKMF(0).mlngCD
        pstrSQL = pstrSQL & "    AND DELDATE = 0 "
        ' Descending CCD order makes the first row read the most recent live history entry. Only
        ' that first row is consumed and the rest are discarded when the reader closes.
        pstrSQL = pstrSQL & "    ORDER BY CCD DESC  "
        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        ' fncSQL_Read_Exec returns True only when the reader has rows. A False result therefore
        ' covers both a customer with no live row and a failed query, and neither case is
        ' distinguished for the caller.
        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    ' Columns are read by alias here, so the order of the SELECT list can change
                    ' without breaking these assignments.
                    mudtKMF(0).mlngCCD = CLng(.Item("CCD"))       '履歴コード
                    mudtKMF(0).mstrNM = CStr(.Item("NM"))       '顧客漢字名
                    mudtKMF(0).mstrZIPCD = CStr(.Item("ZIPCD"))       '郵便番号
                    mudtKMF(0).mstrADDR1 = CStr(.Item("ADDR1"))       '住所１
                    mudtKMF(0).mstrADDR2 = CStr(.Item("ADDR2"))       '住所２
                    mudtKMF(0).mstrADDR3 = CStr(.Item("ADDR3"))       '住所３

                    mudtKMF(0).mintDMFLG = CInt(.Item("DMFLG"))       'DMフラグ
                    mudtKMF(0).mintTENPO = CInt(.Item("TENPO"))       '加入店舗
                    mudtKMF(0).mintTANTO = CInt(.Item("TANTO"))       '担当者

                    pfncRet = True
                Else
                    pfncRet = False
                End If
            End With
        End If


        ' fncSQL_Read_Exec left the reader open. It must be closed here before any other statement
        ' can execute on mcmdMate.
        drdMate.Close()


        'Function 終了

        FncDM顧客_get = pfncRet

    End Function
#End Region

#Region "■■■ Metod Name    FncKMF_DataTable_Get_CCD                    "

    '***********************************************************************************************
    '顧客マスターから、データを取得
    '   引数１    :DataTable 戻り値
    '   引数２    :long      開始履歴コード
    '   引数３    :long      終了履歴コード
    '***********************************************************************************************
    Public Function FncKMF_DataTable_Get_CCD(ByRef DBTable As DataTable, _
                                     lngStart As Long, _
                                     lngEnd As Long _
                                     ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Returns one row per customer code (alias GKAYKU) that has any history row with CCD
        ' inside [lngStart, lngEnd]. The NAME column is the largest name string among those rows.
        ' Deleted rows count too, because DELDATE is not filtered.
        Dim pstrSQL As String = ""                          'SQL作成域

        pfncRet = False

        pstrSQL = " SELECT  NVL(A.CD      ,0  )  AS GKAYKU " & _
                  "       ,MAX(NVL(A.NM  ,' ')) AS NAME " & _
                  "  FROM KMF A "
        '条件
        pstrSQL = pstrSQL & " WHERE A.KAISYA = " & mintKaisya
        ' BETWEEN is inclusive at both ends. If lngStart exceeds lngEnd, no rows match and the
        ' method returns True with an empty table.
        pstrSQL = pstrSQL & "   AND A.CCD BETWEEN " & lngStart & " AND " & lngEnd

        pstrSQL = pstrSQL & " GROUP BY A.CD "

        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1 "

        ' The table is cleared before the Try, so a failed query still leaves the caller with an
        ' empty table rather than stale rows from an earlier call.
        DBTable.Clear()


        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            ' OverwriteChanges replaces rows whose primary key matches. Because the table was just
            ' cleared, this simply fills it with the reader's rows in query order.
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            ' A failed query is logged with its SQL text and reported as False; the exception is
            ' not rethrown.
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        ' The IsClosed check lets this close run whether or not the reader was already closed. It
        ' matters because drdMate is shared with the next statement.
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        FncKMF_DataTable_Get_CCD = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    FncKokyaku_Last_CD                    "
    '***********************************************************************************************
    '顧客マスターから、最終履歴コードを取得
    '   戻り値    :取得結果
    '***********************************************************************************************
    Public Function FncKokyaku_Last_CD() As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Puts the largest CCD used by the company into mlngCCd, counting live and deleted rows
        ' alike. MAX always returns one row, so True is the normal result, and a company with no
        ' rows yields mlngCCd = 0.
        Dim pstrSQL As String = ""                          'SQL作成域


        pfncRet = False

        pstrSQL = " SELECT "
        ' The inner NVL treats null history codes as 0. The outer NVL turns the null MAX of an
        ' empty set into 0, which keeps the CLng below from meeting DBNull.
        pstrSQL = pstrSQL & "  NVL(MAX(NVL(CCD, 0)), 0) AS CCD "                         '数値　　：　
        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "        KAISYA = " & mintKaisya

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mlngCCd = CLng(.Item("CCD"))        '履歴コード

                End If
            End With
        End If


        drdMate.Close()


        'Function 終了

        FncKokyaku_Last_CD = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    FncSK2130_KMF_Check                    "
    '***********************************************************************************************
    '顧客マスターから、入会日と最終売上日を取得
    '   引数１    :long      顧客コード
    '   戻り値    :long      顧客コード（該当無し=0）
    '***********************************************************************************************
    Public Function FncSK2130_KMF_Check(lngCD As Long) As Long
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Looks up a live customer code. When it is found, the method stores the latest sale date
        ' and latest join date in mudtKMF(0); each is the MAX over the code's live history rows
        ' and may come from different rows. It returns lngCD on a hit and 0 otherwise.
        Dim pstrSQL As String = ""                          'SQL作成域


        pfncRet = False

        pstrSQL = " SELECT "
        pstrSQL = pstrSQL & "  NVL(CD        ,0   )  as CD "                         '数値　　：　
        pstrSQL = pstrSQL & " ,MAX(NVL(UDATE ,0   )) as UDATE "    '数値　　：　
        pstrSQL = pstrSQL & " ,MAX(NVL(NYUKAI,0   )) as NYUKAI "    '数値　　：　
        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        ' The company comes from mudtKMF(0), while the customer code comes from the argument, so
        ' mudtKMF(0).mintKAISYA must already be set.
        pstrSQL = pstrSQL & "       KAISYA  = " & mudtKMF(0).mintKAISYA
        pstrSQL = pstrSQL & "    AND CD     = " & lngCD
        pstrSQL = pstrSQL & "    AND DELDATE = 0 "
        ' GROUP BY CD makes an unknown or fully deleted code return no rows at all.
        ' fncSQL_Read_Exec then reports False, and that is how the 0 result arises.
        pstrSQL = pstrSQL & "  GROUP BY CD "
        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mudtKMF(0).mintNYUKAI = CInt(.Item("NYUKAI"))        '入会日
                    mudtKMF(0).mintUDATE = CInt(.Item("UDATE"))        '最終売上日
                    ' The return value is set through the function name. Execution continues to
                    ' the Close below, so the reader is still released on the success path.
                    FncSK2130_KMF_Check = lngCD
                Else
                    FncSK2130_KMF_Check = 0
                End If
            End With
        Else
            FncSK2130_KMF_Check = 0
        End If


        drdMate.Close()


        'Function 終了

    End Function
#End Region

#Region "■■■ Metod Name    FncKMF_Rank_Get                    "
    '***********************************************************************************************
    '顧客マスターから、ランク更新対象データを取得
    '   引数１    :DataTable 戻り値
    '   引数２    :Integer   基準日付
    '***********************************************************************************************
    Public Function FncKMF_Rank_Get(ByRef dtbTable As DataTable, ByVal intDate As Integer) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                       '戻り値
        ' Builds the list of history rows whose rank should change on intDate, with the proposed
        ' new rank in the RANK column. The rows are loaded into mDBTable and handed back as
        ' dtbTable. SEQ and MONSEQ are constant zero columns supplied for the consumer's table
        ' layout.
        Dim dteDate As Date
        Dim intDateFrom As Integer
        Dim pstrSQL As String = ""                          'SQL作成域

        '１年前の日付を計算
        dteDate = CDate(Format(intDate, "0000/00/00")).AddYears(-1)
        ' intDate is an eight-digit yyyyMMdd number. Format with 0000/00/00 inserts the slashes so
        ' CDate can parse it. AddYears(-1) steps back one year, turning a 29 February into the
        ' 28th. The result is formatted back to yyyyMMdd. A value that is not a real date makes
        ' CDate throw, and this method has no Try of its own.
        intDateFrom = CInt(Format(dteDate, "yyyyMMdd"))

        pstrSQL = ""
        ' First block: live rows at rank 1 to 3 with neither a sale nor a join after the date one
        ' year back are proposed for rank 4. Each carries its current POINT so the consumer knows
        ' what the reset would remove.
        pstrSQL = pstrSQL & " SELECT NVL(CCD, 0 ) AS CCD , 4 AS RANK "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(CD    , 0) AS CD "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(POINT , 0) AS POINT "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS SEQ "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS MONSEQ "                         '数値　　：　
        pstrSQL = pstrSQL & "   FROM KMF "
        pstrSQL = pstrSQL & "  WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "    AND DELDATE = 0 "
        pstrSQL = pstrSQL & "    AND RANK BETWEEN 1 AND 3 "
        pstrSQL = pstrSQL & "    AND UDATE < " & intDateFrom
        pstrSQL = pstrSQL & "    AND NYUKAI < " & intDateFrom

        ' UNION ALL keeps duplicates. Blocks 1 and 3 both take rank 3, but block 1 needs UDATE
        ' before the date a year back while block 3 needs UDATE equal to intDate. Those conditions
        ' cannot both hold, so no row appears twice.
        pstrSQL = pstrSQL & " UNION ALL "

        ' Second block: live rank-4 rows with a sale dated exactly intDate are proposed for rank
        ' 2, with POINT reported as 0.
        pstrSQL = pstrSQL & " SELECT NVL(CCD, 0 ) AS CCD , 2 AS RANK "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(CD    , 0) AS CD "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS POINT "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS SEQ "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS MONSEQ "                         '数値　　：　
        pstrSQL = pstrSQL & "   FROM KMF "
        pstrSQL = pstrSQL & "  WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "    AND DELDATE = 0 "
        pstrSQL = pstrSQL & "    AND RANK  = 4 "
        ' Equality on UDATE means only rows whose last sale was stamped on this exact date
        ' qualify. If the job skips a day, the customers who bought on that day are not picked up
        ' later.
        pstrSQL = pstrSQL & "    AND UDATE = " & intDate

        pstrSQL = pstrSQL & " UNION ALL "

        ' Third block: live rank-3 rows that joined before intDate and also sold on intDate are
        ' proposed for rank 2. A rank-3 customer who joins and buys on the same day stays out.
        pstrSQL = pstrSQL & " SELECT NVL(CCD, 0 ) AS CCD , 2 AS RANK "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(CD    , 0) AS CD "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS POINT "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS SEQ "                         '数値　　：　
        pstrSQL = pstrSQL & " ,0 AS MONSEQ "                         '数値　　：　
        pstrSQL = pstrSQL & "   FROM KMF "
        pstrSQL = pstrSQL & "  WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "    AND DELDATE = 0 "
        pstrSQL = pstrSQL & "    AND RANK  = 3 "
        pstrSQL = pstrSQL & "    AND NYUKAI < " & intDate
        pstrSQL = pstrSQL & "    AND UDATE = " & intDate

        'SQL実行
        pfncRet = fncSQL_DataTable_EXEC(pstrSQL)


        '戻り値
        dtbTable = mDBTable

        'Function 終了

        FncKMF_Rank_Get = pfncRet

    End Function
#End Region

#Region "■■■ Name    Fnc顧客ランク_UpDate                    "

    '***********************************************************************************************
    '顧客マスター更新
    '   引数１   :Integer   :顧客ＤＢランク内容のランク
    '***********************************************************************************************
    Public Function Fnc顧客ランク_UpDate(ByVal intRANK As Integer) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Writes intRANK to the history row named by mintKaisya and mlngCCd and stamps HENDATE,
        ' KOSDATE and KOSTIME from the client clock. It runs inside the caller's mtrnOracle
        ' through FncSQL_write_Exec_No and does not commit.
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = ""
        pstrSQL = pstrSQL & " UPDATE KMF SET "
        ' Format(Now, "yyyyMMdd") gives the eight-digit date number used for every date column
        ' here. HHmmss gives a six-digit 24-hour time, so 9:30:00 is written as 093000 and stored
        ' as the number 93000.
        pstrSQL = pstrSQL & "   HENDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSTIME = " & Format(Now, "HHmmss")
        pstrSQL = pstrSQL & "  ,RANK    = " & intRANK
        'スラッシュで２０１３年　　ランク４ランク更新無し　　２０１５年　　ランクの変更
        If intRANK = 4 Then
            'ポイント処理
            pstrSQL = pstrSQL & "  ,POINT   = 0 "
            ' For rank 4 the points are zeroed and PDATE/PTIME are stamped with the current clock.
            ' Fnc取引日付_Syori only writes point data when its date and time are later than
            ' PDATE/PTIME, so any older point event arriving after this reset is ignored.
            pstrSQL = pstrSQL & "  ,PDATE   =  " & CInt(Format(Now, "yyyyMMdd"))
            pstrSQL = pstrSQL & "  ,PTIME   =  " & CInt(Format(Now, "HHmmss"))
        End If
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        ' mlngCCd must be set before the call. No CD check is made, so within the company the
        ' history code alone selects the row.
        pstrSQL = pstrSQL & "   AND CCD    = " & mlngCCd
        '更新
        pfncRet = FncSQL_write_Exec_No(pstrSQL)



        'Function 終了

        Fnc顧客ランク_UpDate = pfncRet

    End Function

#End Region

#Region "■■■ Name    Fnc顧客ランク_UpDate_A                    "

    '***********************************************************************************************
    '顧客マスター更新
    '   引数１   :Integer   :顧客ＤＢランク内容のランク
    '***********************************************************************************************
    Public Function Fnc顧客ランク_UpDate_A(ByVal intRANK As Integer) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Same as Fnc顧客ランク_UpDate, but it also stamps the fixed program id SK1091 on the row. It
        ' too runs in the caller's transaction without committing.
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = ""
        pstrSQL = pstrSQL & " UPDATE KMF SET "
        pstrSQL = pstrSQL & "   HENDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSTIME = " & Format(Now, "HHmmss")
        pstrSQL = pstrSQL & "  ,RANK    = " & intRANK
        ' The program id here is a literal in the SQL text, not the :PGMID bind used by the insert
        ' and change paths, so no parameter needs clearing afterwards.
        pstrSQL = pstrSQL & "  ,PGMID   = 'SK1091' "
        'スラッシュで２０１３年　　ランク４ランク更新無し　　２０１５年　　ランクの変更
        If intRANK = 4 Then
            'ポイント処理
            pstrSQL = pstrSQL & "  ,POINT   = 0 "
            pstrSQL = pstrSQL & "  ,PDATE   =  " & CInt(Format(Now, "yyyyMMdd"))
            pstrSQL = pstrSQL & "  ,PTIME   =  " & CInt(Format(Now, "HHmmss"))
        End If
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "   AND CCD    = " & mlngCCd
        '更新
        pfncRet = FncSQL_write_Exec_No(pstrSQL)

        'Function 終了

        Fnc顧客ランク_UpDate_A = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    Fnc顧客ランク２_ALLKMF_Get                    "
    '***********************************************************************************************
    '顧客マスターより、ランク対象顧客を取得
    '   引数１    :DataTable 戻り値
    '***********************************************************************************************
    Public Function Fnc顧客ランク２_ALLKMF_Get(ByRef dtbTable As DataTable, _
                                              ByVal lngKyakuS As Long, _
                                              ByVal lngKyakuE As Long _
                                              ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        ' Loads CCD, RANK, TANTO, CD and POINT of every live history row with CCD in [lngKyakuS,
        ' lngKyakuE], ordered by CCD. pfncRet starts True and only the Catch sets it False, so an
        ' empty range still reports success.
        Dim pstrSQL As String = ""

        pstrSQL = "SELECT NVL(CCD  ,0 ) AS CCD " & vbNewLine _
                & "     ,NVL(RANK ,0 ) AS RANK " & vbNewLine _
                & "     ,NVL(TANTO,0 ) AS TANTO " & vbNewLine _
                & " ,NVL(CD    , 0) AS CD " & vbNewLine _
                & " ,NVL(POINT , 0) AS POINT " & vbNewLine _
                & "FROM KMF" & vbNewLine
        '条件
        pstrSQL = pstrSQL & "WHERE KAISYA = " & mintKaisya & vbNewLine
        pstrSQL = pstrSQL & "  AND DELDATE = 0 "
        pstrSQL = pstrSQL & "  AND CCD BETWEEN " & lngKyakuS & " AND " & lngKyakuE

        pstrSQL = pstrSQL & "ORDER BY CCD"

        ' Clearing before the Try means a failed query returns False with an empty table instead
        ' of leftover rows.
        dtbTable.Clear()

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            dtbTable.Clear()
            dtbTable.Load(drdMate, LoadOption.OverwriteChanges)

        Catch ex As Exception
            '■■■ 20141017 ▼▼▼　Point制
            If gblnAutoRun = False Then
                ' gblnAutoRun chooses which of the two mobjcommDB error routines receives the
                ' failing SQL. The same choice appears in FncSQL_write_Exec_No.
                mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            Else
                mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, pstrSQL, Nothing)
            End If
            '■■■ 20141017 ▲▲▲　Point制
            pfncRet = False
        End Try

        ' Closing here frees the shared reader for the next statement, whether or not the load
        ' succeeded.
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        Fnc顧客ランク２_ALLKMF_Get = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    Fnc顧客ランク２_URTZM_Get                    "
    '***********************************************************************************************
    '売掛情報より、取引額を取得
    '   引数１    :DataTable 戻り値
    '***********************************************************************************************
    Public Function Fnc顧客ランク２_URTZM_Get(ByRef dtbTable As DataTable, _
                                              ByVal intdateS As Integer, _
                                              ByVal intdatee As Integer, _
                                              ByVal lngKyakuS As Long, _
                                              ByVal lngKyakuE As Long _
                                              ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        ' Totals URKEI per CCD from URTZM over live rows with KUBN 1, 2, 11 or 12, BGYO 0, S_DATE
        ' in [intdateS, intdatee] and CCD in [lngKyakuS, lngKyakuE]. A CCD with no such rows is
        ' absent from the result rather than present with a zero total.
        Dim pstrSQL As String = ""

        pstrSQL = "SELECT NVL(CCD  ,0 )  AS CCD " & vbNewLine _
                & "     ,SUM(NVL(URKEI ,0 )) AS URKEI " & vbNewLine _
                & "FROM URTZM " & vbNewLine
        '条件
        pstrSQL = pstrSQL & "WHERE KAISYA = " & mintKaisya & vbNewLine
        pstrSQL = pstrSQL & "  AND DELDATE = 0 "

        pstrSQL = pstrSQL & "  AND KUBN IN ( 1,2,11,12 )"

        pstrSQL = pstrSQL & "  AND BGYO = 0 "

        ' Both date bounds are inclusive yyyyMMdd numbers, so a single day is selected by passing
        ' the same value twice.
        pstrSQL = pstrSQL & "  AND S_DATE BETWEEN " & intdateS & " AND " & intdatee

        pstrSQL = pstrSQL & "  AND CCD    BETWEEN " & lngKyakuS & " AND " & lngKyakuE

        'グルーピング
        pstrSQL = pstrSQL & " GROUP BY CCD "

        '並び順
        pstrSQL = pstrSQL & " ORDER BY CCD "

        ' The table is emptied before the Try, so on failure the caller sees no rows and False.
        dtbTable.Clear()

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            dtbTable.Clear()
            dtbTable.Load(drdMate, LoadOption.OverwriteChanges)

        Catch ex As Exception
            '■■■ 20141017 ▼▼▼　Point制
            If gblnAutoRun = False Then
                mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            Else
                mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, pstrSQL, Nothing)
            End If
            '■■■ 20141017 ▲▲▲　Point制
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        Fnc顧客ランク２_URTZM_Get = pfncRet

    End Function

#End Region

#Region "■■■ Name    Fnc顧客ランク２_UpDate                    "

    '***********************************************************************************************
    '顧客マスター更新
    '   引数１   :Integer   :顧客ＤＢランク内容のランク
    '   引数２   :Long      :担当者
    '***********************************************************************************************
    Public Function Fnc顧客ランク２_UpDate(ByVal intRANK As Integer, ByVal LngTANTO As Long) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Sets the rank and the staff code on the history row given by mintKaisya and mlngCCd and
        ' stamps program id SK1092. Here the point reset and the PDATE/PTIME stamp happen for rank
        ' 5, not for rank 4 as in the other two rank updaters. It runs in the caller's
        ' transaction.
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = ""
        pstrSQL = pstrSQL & " UPDATE KMF SET "
        pstrSQL = pstrSQL & "   HENDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSDATE = " & Format(Now, "yyyyMMdd")
        pstrSQL = pstrSQL & "  ,KOSTIME = " & Format(Now, "HHmmss")
        pstrSQL = pstrSQL & "  ,RANK    = " & intRANK
        pstrSQL = pstrSQL & "  ,TANTO   = " & LngTANTO
        pstrSQL = pstrSQL & "  ,PGMID   = 'SK1092' "
        ' Only rank 5 zeroes POINT. A row moved to rank 4 by this method keeps its points.
        If intRANK = 5 Then
            'ポイント処理
            pstrSQL = pstrSQL & "  ,POINT   = 0 "
            pstrSQL = pstrSQL & "  ,PDATE   =  " & CInt(Format(Now, "yyyyMMdd"))
            pstrSQL = pstrSQL & "  ,PTIME   =  " & CInt(Format(Now, "HHmmss"))
        End If
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "   AND CCD    = " & mlngCCd
        '更新
        pfncRet = FncSQL_write_Exec_No(pstrSQL)



        'Function 終了

        Fnc顧客ランク２_UpDate = pfncRet

    End Function

#End Region
#Region "■■■ Metod Name    Fnc消去処理                    "
    '***********************************************************************************************
    '顧客マスター削除
    '   戻り値    :処理結果
    '   引数      :無し
    '***********************************************************************************************
    Public Function Fnc消去処理() As Boolean

        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        ' Physically deletes one history row, keyed by mudtKMF(0).mintKAISYA and
        ' mudtKMF(0).mlngCCD, inside the caller's transaction. Other history rows of the same
        ' customer code remain. A key that matches nothing still returns True, because
        ' ExecuteNonQuery does not fail when zero rows are affected.
        Dim pstrSQL As String = ""                              'SQL作成域
        'SQL文作成
        '条件
        pstrSQL = ""
        pstrSQL = pstrSQL & " DELETE FROM KMF "
        pstrSQL = pstrSQL & "  WHERE "
        pstrSQL = pstrSQL & "        KAISYA = " & mudtKMF(0).mintKAISYA
        pstrSQL = pstrSQL & "    AND CCD     = " & mudtKMF(0).mlngCCD
        'SQL実行
        pfncRet = FncSQL_write_Exec_No(pstrSQL)

        'Function 終了
        Fnc消去処理 = pfncRet

    End Function

#End Region


#Region "■■■ Metod Name    Fnc直近売掛締日取得                                "
    ''' <summary>
    ''' Returns the latest URTZT S_DATE on or before intDate for customer mlngCd with KUBN 0, DKUBN
    ''' 100 and DELDATE 0. It gives 0 when there is no such date and -1 when the read reports
    ''' failure.
    ''' </summary>
    Public Function Fnc直近売掛締日取得(intDate As Integer) As Integer
        Dim pfncRet As Boolean                              '戻り値
        Dim intSDate As Integer = 0
        '--------------------------------------------------
        Dim pstrSQL As String = ""                          'SQL作成域


        pstrSQL = ""
        ' MAX always yields one row, so an empty match comes back as NVL's 0 rather than as an
        ' empty reader. The -1 path is therefore reached only when the query itself fails.
        pstrSQL = pstrSQL & " SELECT NVL(MAX(S_DATE), 0 )  AS SDATE "                         '数値　　：　
        pstrSQL = pstrSQL & " FROM URTZT "
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        ' The customer filter uses the mlngCd selector field, not mudtKMF(0), so the caller sets
        ' mlngCd and mintKaisya first.
        pstrSQL = pstrSQL & "   AND KYAKU  = " & mlngCd
        pstrSQL = pstrSQL & "   AND KUBN   = 0 "
        pstrSQL = pstrSQL & "   AND DKUBN  = 100 "
        pstrSQL = pstrSQL & "   AND DELDATE = 0 "
        ' The bound is inclusive, so a closing date equal to intDate is returned.
        pstrSQL = pstrSQL & "   AND S_DATE <= " & intDate


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    intSDate = CInt(.Item("SDATE"))                         '数値　　：　
                End If

            End With
        Else
            intSDate = -1
        End If


        drdMate.Close()
        Fnc直近売掛締日取得 = intSDate

    End Function


#End Region

#Region "■■■ Metod Name    Fnc送信顧客ファイル処理        "

    '***********************************************************************************************
    '送信顧客内容処理
    '   戻り値                                    ＣＯＭ作成用
    '   処理     :ＣＯＭパラメータ  ：パラメータ   ：クラス   ：メソッド名
    '    新規                       :   1     : MEI  :           :
    '    変更                       :   2     : MEI  :           :
    '    削除                       :   3     : MEI  :           :
    '***********************************************************************************************
    Public Function Fnc送信顧客ファイル処理(ByVal intMode As Integer) As Boolean

        ' Dispatches the SKMF mirroring by mode. Mode 1 rebuilds a customer's SKMF rows from KMF,
        ' mode 3 runs SKMF's delete-target SQL, and mode 4 runs SKMF's delete SQL. Any other mode,
        ' including 2, leaves pfncRet at its default False.
        Dim pfncRet As Boolean                              '戻り値

        ' mobjSKMF receives this connection, logger and transaction before any mode runs. Its
        ' statements therefore use the same session and the same mtrnOracle as the caller's KMF
        ' work.
        mobjSKMF.mcnnMate = mcnnMate
        mobjSKMF.mobjcommDB = mobjcommDB

        mobjSKMF.mtrnOracle = mtrnOracle

        Select Case intMode
            Case 新規
                pfncRet = Fnc顧客_TO_送信顧客()
            Case 削除
                pfncRet = Sub送信顧客_削除対象()
            ' Mode 4 has no named constant. It reads its keys from the selector fields, unlike
            ' mode 3, which reads them from mudtKMF(0).
            Case 4
                pfncRet = Sub送信顧客_削除()
        End Select

        'Function 終了
        Fnc送信顧客ファイル処理 = pfncRet

    End Function
    ''' <summary>
    ''' Returns True without touching the database.
    ''' </summary>
    Private Function Sub送信顧客_新規() As Boolean

        'TRUE ==>OK
        Dim pfncRet As Boolean = True
        Return pfncRet


    End Function

    ''' <summary>
    ''' Mode 3 takes its keys from mudtKMF(0)'s company and customer code. The SQL text itself is
    ''' built by mobjSKMF's Sub削除対象_SQL_作成 and executed by mobjSKMF's own writer.
    ''' </summary>
    Private Function Sub送信顧客_削除対象() As Boolean

        'TRUE ==>OK
        Dim pfncRet As Boolean = True
        Dim pstrSQL As String = ""
        With mobjSKMF
            .mintKaisya = mudtKMF(0).mintKAISYA
            .mlngCD = mudtKMF(0).mlngCD

            ' The builder fills pstrSQL through its ByRef argument. The same string is then
            ' executed on mobjSKMF.
            .Sub削除対象_SQL_作成(pstrSQL)
            'SQL
            pfncRet = .FncSQL_write_Exec_No(pstrSQL)
        End With

        Return pfncRet


    End Function

    ''' <summary>
    ''' Mode 4 keys the SKMF delete by the selector fields mintKaisya and mlngCd rather than
    ''' mudtKMF(0), so the caller must set those fields for this mode.
    ''' </summary>
    Private Function Sub送信顧客_削除() As Boolean

        'TRUE ==>OK
        Dim pfncRet As Boolean = True
        Dim pstrSQL As String = ""
        With mobjSKMF
            .mintKaisya = mintKaisya
            .mlngCD = mlngCd

            .Sub削除_SQL_作成(pstrSQL)
            'SQL
            pfncRet = .FncSQL_write_Exec_No(pstrSQL)
        End With

        Return pfncRet


    End Function

    ''' <summary>
    ''' Replaces every SKMF row of mudtKMF(0)'s customer code. The delete must succeed before the
    ''' insert runs, and a failed delete returns False at once without attempting the insert. Both
    ''' statements go through mobjSKMF's writer, which was given mtrnOracle in the dispatcher.
    ''' </summary>
    Private Function Fnc顧客_TO_送信顧客() As Boolean

        Dim pfncRet As Boolean = True

        Dim pstrSQL As String = ""

        With mobjSKMF


            'DELETE
            pstrSQL = ""
            ' The old rows are deleted first so that the INSERT ... SELECT below does not add a
            ' second copy of history rows already mirrored.
            pstrSQL = pstrSQL & " DELETE FROM SKMF "
            pstrSQL = pstrSQL & "  WHERE "
            pstrSQL = pstrSQL & "        KAISYA = " & mudtKMF(0).mintKAISYA
            pstrSQL = pstrSQL & "    AND CD     = " & mudtKMF(0).mlngCD
            'SQL実行
            If .FncSQL_write_Exec_No(pstrSQL) = False Then
                Return False
            End If

            'INSERT
            Call sub顧客_To_送信顧客_SQL(pstrSQL)
            'SQL
            pfncRet = .FncSQL_write_Exec_No(pstrSQL)

        End With

        Return pfncRet


    End Function

    ''' <summary>
    ''' Builds an INSERT ... SELECT that copies every KMF history row of mudtKMF(0)'s customer code
    ''' into SKMF, column for column. The two column lists are matched by position, so a new column
    ''' must be added at the same place in both. DELFLAG has no KMF source and receives the literal
    ''' 0.
    ''' </summary>
    Private Sub sub顧客_To_送信顧客_SQL(ByRef strSQL As String)


        strSQL = ""
        strSQL = strSQL & "INSERT INTO SKMF ("
        strSQL = strSQL & "  KAISYA"
        strSQL = strSQL & " ,CD"
        strSQL = strSQL & " ,CCD"
        strSQL = strSQL & " ,NM"
        strSQL = strSQL & " ,KANA"
        strSQL = strSQL & " ,TEL"
        strSQL = strSQL & " ,KEITAI"
        strSQL = strSQL & " ,FAX"
        strSQL = strSQL & " ,MAIL"
        strSQL = strSQL & " ,MAIL1"
        strSQL = strSQL & " ,ZIPCD"
        strSQL = strSQL & " ,ADDR1"
        strSQL = strSQL & " ,ADDR2"
        strSQL = strSQL & " ,ADDR3"
        strSQL = strSQL & " ,OYACD"
        strSQL = strSQL & " ,TENPO"
        strSQL = strSQL & " ,TANTO"
        strSQL = strSQL & " ,SYOKAISYA"
        strSQL = strSQL & " ,NYUKAI"
        strSQL = strSQL & " ,SEX"
        strSQL = strSQL & " ,MARR"
        strSQL = strSQL & " ,TYMD"
        strSQL = strSQL & " ,SYKGYO"
        strSQL = strSQL & " ,CHIKU"
        strSQL = strSQL & " ,RANK"
        strSQL = strSQL & " ,SKUBN1"
        strSQL = strSQL & " ,SKUBN2"
        strSQL = strSQL & " ,SKUBN3"
        strSQL = strSQL & " ,SKUBN4"
        strSQL = strSQL & " ,SKUBN5"
        strSQL = strSQL & " ,SKUBN6"
        strSQL = strSQL & " ,MEIFLG"
        strSQL = strSQL & " ,DMFLG"
        strSQL = strSQL & " ,MAILFLG"
        strSQL = strSQL & " ,BKKUBN"
        strSQL = strSQL & " ,KAKFLG"
        strSQL = strSQL & " ,UOYACD"
        strSQL = strSQL & " ,GENDO"
        strSQL = strSQL & " ,SIME1"
        strSQL = strSQL & " ,SITE1"
        strSQL = strSQL & " ,SIME2"
        strSQL = strSQL & " ,SITE2"
        strSQL = strSQL & " ,SIME3"
        strSQL = strSQL & " ,SITE3"
        strSQL = strSQL & " ,SIME4"
        strSQL = strSQL & " ,SITE4"
        strSQL = strSQL & " ,KYAKUKUBN"
        strSQL = strSQL & " ,UDATE"
        strSQL = strSQL & " ,PDATE"
        strSQL = strSQL & " ,POINT"
        strSQL = strSQL & " ,MEMO"
        strSQL = strSQL & " ,SETDATE"
        strSQL = strSQL & " ,HENDATE"
        strSQL = strSQL & " ,KOSDATE"
        strSQL = strSQL & " ,KOSTIME"
        strSQL = strSQL & " ,TNMTNO"
        strSQL = strSQL & " ,PGMID"
        strSQL = strSQL & " ,PTIME"
        strSQL = strSQL & " ,DELDATE"
        strSQL = strSQL & " ,PRANK"
        strSQL = strSQL & " ,DELFLAG "
        strSQL = strSQL & " ,YUKODATE "
        strSQL = strSQL & " ,KARUTE1 "
        strSQL = strSQL & " ,KARUTE2 "
        strSQL = strSQL & " ,KARUTE3 "
        strSQL = strSQL & " ,KARUTE4 "
        strSQL = strSQL & " ,KARUTE5 "
        strSQL = strSQL & " ,KARUTE6 "
        strSQL = strSQL & " ,KARUTE7 "
        strSQL = strSQL & " ,KARUTE8 "
        strSQL = strSQL & " ,KARUTE9 "
        strSQL = strSQL & " ,KARUTE10 "
        strSQL = strSQL & " ,KARUTE11 "
        strSQL = strSQL & " ,KARUTE12 "
        strSQL = strSQL & " ) "
        strSQL = strSQL & " SELECT  "
        strSQL = strSQL & "  KAISYA"
        strSQL = strSQL & " ,CD"
        strSQL = strSQL & " ,CCD"
        strSQL = strSQL & " ,NM"
        strSQL = strSQL & " ,KANA"
        strSQL = strSQL & " ,TEL"
        strSQL = strSQL & " ,KEITAI"
        strSQL = strSQL & " ,FAX"
        strSQL = strSQL & " ,MAIL"
        strSQL = strSQL & " ,MAIL1"
        strSQL = strSQL & " ,ZIPCD"
        strSQL = strSQL & " ,ADDR1"
        strSQL = strSQL & " ,ADDR2"
        strSQL = strSQL & " ,ADDR3"
        strSQL = strSQL & " ,OYACD"
        strSQL = strSQL & " ,TENPO"
        strSQL = strSQL & " ,TANTO"
        strSQL = strSQL & " ,SYOKAISYA"
        strSQL = strSQL & " ,NYUKAI"
        strSQL = strSQL & " ,SEX"
        strSQL = strSQL & " ,MARR"
        strSQL = strSQL & " ,TYMD"
        strSQL = strSQL & " ,SYKGYO"
        strSQL = strSQL & " ,CHIKU"
        strSQL = strSQL & " ,RANK"
        strSQL = strSQL & " ,SKUBN1"
        strSQL = strSQL & " ,SKUBN2"
        strSQL = strSQL & " ,SKUBN3"
        strSQL = strSQL & " ,SKUBN4"
        strSQL = strSQL & " ,SKUBN5"
        strSQL = strSQL & " ,SKUBN6"
        strSQL = strSQL & " ,MEIFLG"
        strSQL = strSQL & " ,DMFLG"
        strSQL = strSQL & " ,MAILFLG"
        strSQL = strSQL & " ,BKKUBN"
        strSQL = strSQL & " ,KAKFLG"
        strSQL = strSQL & " ,UOYACD"
        strSQL = strSQL & " ,GENDO"
        strSQL = strSQL & " ,SIME1"
        strSQL = strSQL & " ,SITE1"
        strSQL = strSQL & " ,SIME2"
        strSQL = strSQL & " ,SITE2"
        strSQL = strSQL & " ,SIME3"
        strSQL = strSQL & " ,SITE3"
        strSQL = strSQL & " ,SIME4"
        strSQL = strSQL & " ,SITE4"
        strSQL = strSQL & " ,KYAKUKUBN"
        strSQL = strSQL & " ,UDATE"
        strSQL = strSQL & " ,PDATE"
        strSQL = strSQL & " ,POINT"
        strSQL = strSQL & " ,MEMO"
        strSQL = strSQL & " ,SETDATE"
        strSQL = strSQL & " ,HENDATE"
        strSQL = strSQL & " ,KOSDATE"
        strSQL = strSQL & " ,KOSTIME"
        strSQL = strSQL & " ,TNMTNO"
        strSQL = strSQL & " ,PGMID"
        strSQL = strSQL & " ,PTIME"
        strSQL = strSQL & " ,DELDATE"
        strSQL = strSQL & " ,PRANK"
        ' The literal 0 lands in DELFLAG, the column at the same position in the INSERT list
        ' above.
        strSQL = strSQL & " ,0       "
        strSQL = strSQL & " ,YUKODATE "
        strSQL = strSQL & " ,KARUTE1 "
        strSQL = strSQL & " ,KARUTE2 "
        strSQL = strSQL & " ,KARUTE3 "
        strSQL = strSQL & " ,KARUTE4 "
        strSQL = strSQL & " ,KARUTE5 "
        strSQL = strSQL & " ,KARUTE6 "
        strSQL = strSQL & " ,KARUTE7 "
        strSQL = strSQL & " ,KARUTE8 "
        strSQL = strSQL & " ,KARUTE9 "
        strSQL = strSQL & " ,KARUTE10 "
        strSQL = strSQL & " ,KARUTE11 "
        strSQL = strSQL & " ,KARUTE12 "
        strSQL = strSQL & " FROM KMF "
        strSQL = strSQL & "  WHERE "
        ' There is no DELDATE filter here, so deleted history rows of the customer are copied as
        ' well and keep their DELDATE values.
        strSQL = strSQL & "        KAISYA = " & mudtKMF(0).mintKAISYA
        strSQL = strSQL & "    AND CD     = " & mudtKMF(0).mlngCD

    End Sub
#End Region

#Region "■■■ Metod Name    Fnc送信顧客ファイル処理_CCD        "

    '***********************************************************************************************
    '送信顧客内容処理
    '   戻り値                                    ＣＯＭ作成用
    '   処理     :ＣＯＭパラメータ  ：パラメータ   ：クラス   ：メソッド名
    '    新規                       :   1     : MEI  :           :
    '***********************************************************************************************
    Public Function Fnc送信顧客ファイル処理_CCD(ByVal intMode As Integer) As Boolean

        ' Only mode 1 is handled. It mirrors a single history row selected by mintKaisya and
        ' mlngCCd. Every other mode returns False.
        Dim pfncRet As Boolean

        mobjSKMF.mcnnMate = mcnnMate
        mobjSKMF.mobjcommDB = mobjcommDB

        ' The transaction is handed over before the copy so that the delete and the insert on SKMF
        ' commit or roll back with the caller's work.
        mobjSKMF.mtrnOracle = mtrnOracle

        Select Case intMode
            Case 新規
                pfncRet = Fnc顧客_TO_送信顧客_CCD()
        End Select

        'Function 終了
        Fnc送信顧客ファイル処理_CCD = pfncRet

    End Function

    ''' <summary>
    ''' Deletes the SKMF row with this history code and then reinserts it from KMF. A failed delete
    ''' stops the method before the insert and returns False.
    ''' </summary>
    Private Function Fnc顧客_TO_送信顧客_CCD() As Boolean

        Dim pfncRet As Boolean = True

        Dim pstrSQL As String = ""

        With mobjSKMF


            'DELETE
            pstrSQL = ""
            pstrSQL = pstrSQL & " DELETE FROM SKMF "
            pstrSQL = pstrSQL & "  WHERE "
            pstrSQL = pstrSQL & "        KAISYA = " & mintKaisya
            ' Unlike the mode-1 copy above, the key here is the history code from the selector
            ' fields. Other history rows of the same customer are left as they are in SKMF.
            pstrSQL = pstrSQL & "    AND CCD    = " & mlngCCd
            'SQL実行
            If .FncSQL_write_Exec_No(pstrSQL) = False Then
                Return False
            End If

            'INSERT
            Call sub顧客_To_送信顧客_SQL_CCD(pstrSQL)
            'SQL
            pfncRet = .FncSQL_write_Exec_No(pstrSQL)

        End With

        Return pfncRet


    End Function

    ''' <summary>
    ''' Same positional column-by-column copy as sub顧客_To_送信顧客_SQL, restricted to one CCD taken from
    ''' mintKaisya and mlngCCd. DELFLAG again receives the literal 0.
    ''' </summary>
    Private Sub sub顧客_To_送信顧客_SQL_CCD(ByRef strSQL As String)


        strSQL = ""
        strSQL = strSQL & "INSERT INTO SKMF ("
        strSQL = strSQL & "  KAISYA"
        strSQL = strSQL & " ,CD"
        strSQL = strSQL & " ,CCD"
        strSQL = strSQL & " ,NM"
        strSQL = strSQL & " ,KANA"
        strSQL = strSQL & " ,TEL"
        strSQL = strSQL & " ,KEITAI"
        strSQL = strSQL & " ,FAX"
        strSQL = strSQL & " ,MAIL"
        strSQL = strSQL & " ,MAIL1"
        strSQL = strSQL & " ,ZIPCD"
        strSQL = strSQL & " ,ADDR1"
        strSQL = strSQL & " ,ADDR2"
        strSQL = strSQL & " ,ADDR3"
        strSQL = strSQL & " ,OYACD"
        strSQL = strSQL & " ,TENPO"
        strSQL = strSQL & " ,TANTO"
        strSQL = strSQL & " ,SYOKAISYA"
        strSQL = strSQL & " ,NYUKAI"
        strSQL = strSQL & " ,SEX"
        strSQL = strSQL & " ,MARR"
        strSQL = strSQL & " ,TYMD"
        strSQL = strSQL & " ,SYKGYO"
        strSQL = strSQL & " ,CHIKU"
        strSQL = strSQL & " ,RANK"
        strSQL = strSQL & " ,SKUBN1"
        strSQL = strSQL & " ,SKUBN2"
        strSQL = strSQL & " ,SKUBN3"
        strSQL = strSQL & " ,SKUBN4"
        strSQL = strSQL & " ,SKUBN5"
        strSQL = strSQL & " ,SKUBN6"
        strSQL = strSQL & " ,MEIFLG"
        strSQL = strSQL & " ,DMFLG"
        strSQL = strSQL & " ,MAILFLG"
        strSQL = strSQL & " ,BKKUBN"
        strSQL = strSQL & " ,KAKFLG"
        strSQL = strSQL & " ,UOYACD"
        strSQL = strSQL & " ,GENDO"
        strSQL = strSQL & " ,SIME1"
        strSQL = strSQL & " ,SITE1"
        strSQL = strSQL & " ,SIME2"
        strSQL = strSQL & " ,SITE2"
        strSQL = strSQL & " ,SIME3"
        strSQL = strSQL & " ,SITE3"
        strSQL = strSQL & " ,SIME4"
        strSQL = strSQL & " ,SITE4"
        strSQL = strSQL & " ,KYAKUKUBN"
        strSQL = strSQL & " ,UDATE"
        strSQL = strSQL & " ,PDATE"
        strSQL = strSQL & " ,POINT"
        strSQL = strSQL & " ,MEMO"
        strSQL = strSQL & " ,SETDATE"
        strSQL = strSQL & " ,HENDATE"
        strSQL = strSQL & " ,KOSDATE"
        strSQL = strSQL & " ,KOSTIME"
        strSQL = strSQL & " ,TNMTNO"
        strSQL = strSQL & " ,PGMID"
        strSQL = strSQL & " ,PTIME"
        strSQL = strSQL & " ,DELDATE"
        strSQL = strSQL & " ,PRANK"
        strSQL = strSQL & " ,DELFLAG "
        strSQL = strSQL & " ,YUKODATE "
        strSQL = strSQL & " ,KARUTE1 "
        strSQL = strSQL & " ,KARUTE2 "
        strSQL = strSQL & " ,KARUTE3 "
        strSQL = strSQL & " ,KARUTE4 "
        strSQL = strSQL & " ,KARUTE5 "
        strSQL = strSQL & " ,KARUTE6 "
        strSQL = strSQL & " ,KARUTE7 "
        strSQL = strSQL & " ,KARUTE8 "
        strSQL = strSQL & " ,KARUTE9 "
        strSQL = strSQL & " ,KARUTE10 "
        strSQL = strSQL & " ,KARUTE11 "
        strSQL = strSQL & " ,KARUTE12 "
        strSQL = strSQL & " ) "
        strSQL = strSQL & " SELECT  "
        strSQL = strSQL & "  KAISYA"
        strSQL = strSQL & " ,CD"
        strSQL = strSQL & " ,CCD"
        strSQL = strSQL & " ,NM"
        strSQL = strSQL & " ,KANA"
        strSQL = strSQL & " ,TEL"
        strSQL = strSQL & " ,KEITAI"
        strSQL = strSQL & " ,FAX"
        strSQL = strSQL & " ,MAIL"
        strSQL = strSQL & " ,MAIL1"
        strSQL = strSQL & " ,ZIPCD"
        strSQL = strSQL & " ,ADDR1"
        strSQL = strSQL & " ,ADDR2"
        strSQL = strSQL & " ,ADDR3"
        strSQL = strSQL & " ,OYACD"
        strSQL = strSQL & " ,TENPO"
        strSQL = strSQL & " ,TANTO"
        strSQL = strSQL & " ,SYOKAISYA"
        strSQL = strSQL & " ,NYUKAI"
        strSQL = strSQL & " ,SEX"
        strSQL = strSQL & " ,MARR"
        strSQL = strSQL & " ,TYMD"
        strSQL = strSQL & " ,SYKGYO"
        strSQL = strSQL & " ,CHIKU"
        strSQL = strSQL & " ,RANK"
        strSQL = strSQL & " ,SKUBN1"
        strSQL = strSQL & " ,SKUBN2"
        strSQL = strSQL & " ,SKUBN3"
        strSQL = strSQL & " ,SKUBN4"
        strSQL = strSQL & " ,SKUBN5"
        strSQL = strSQL & " ,SKUBN6"
        strSQL = strSQL & " ,MEIFLG"
        strSQL = strSQL & " ,DMFLG"
        strSQL = strSQL & " ,MAILFLG"
        strSQL = strSQL & " ,BKKUBN"
        strSQL = strSQL & " ,KAKFLG"
        strSQL = strSQL & " ,UOYACD"
        strSQL = strSQL & " ,GENDO"
        strSQL = strSQL & " ,SIME1"
        strSQL = strSQL & " ,SITE1"
        strSQL = strSQL & " ,SIME2"
        strSQL = strSQL & " ,SITE2"
        strSQL = strSQL & " ,SIME3"
        strSQL = strSQL & " ,SITE3"
        strSQL = strSQL & " ,SIME4"
        strSQL = strSQL & " ,SITE4"
        strSQL = strSQL & " ,KYAKUKUBN"
        strSQL = strSQL & " ,UDATE"
        strSQL = strSQL & " ,PDATE"
        strSQL = strSQL & " ,POINT"
        strSQL = strSQL & " ,MEMO"
        strSQL = strSQL & " ,SETDATE"
        strSQL = strSQL & " ,HENDATE"
        strSQL = strSQL & " ,KOSDATE"
        strSQL = strSQL & " ,KOSTIME"
        strSQL = strSQL & " ,TNMTNO"
        strSQL = strSQL & " ,PGMID"
        strSQL = strSQL & " ,PTIME"
        strSQL = strSQL & " ,DELDATE"
        strSQL = strSQL & " ,PRANK"
        strSQL = strSQL & " ,0       "
        strSQL = strSQL & " ,YUKODATE "
        strSQL = strSQL & " ,KARUTE1 "
        strSQL = strSQL & " ,KARUTE2 "
        strSQL = strSQL & " ,KARUTE3 "
        strSQL = strSQL & " ,KARUTE4 "
        strSQL = strSQL & " ,KARUTE5 "
        strSQL = strSQL & " ,KARUTE6 "
        strSQL = strSQL & " ,KARUTE7 "
        strSQL = strSQL & " ,KARUTE8 "
        strSQL = strSQL & " ,KARUTE9 "
        strSQL = strSQL & " ,KARUTE10 "
        strSQL = strSQL & " ,KARUTE11 "
        strSQL = strSQL & " ,KARUTE12 "
        strSQL = strSQL & " FROM KMF "
        strSQL = strSQL & "  WHERE "
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND CCD    = " & mlngCCd

    End Sub
#End Region

    ''' <summary>
    ''' Lower store bound for fncSQL_Get_MemberCount and fncSQL_Get_NewMember. The constructor sets
    ''' the range to 0–99999, and when the range is exactly those two values those queries add no
    ''' store condition at all.
    ''' </summary>
    Public Property StartTenpo() As Integer
        Get
            Return (mintStartTenpo)      'Get
        End Get
        Set(ByVal Value As Integer)   'Set
            mintStartTenpo = Value
        End Set
    End Property
    ''' <summary>
    ''' Upper store bound. Setting it equal to StartTenpo makes the count queries use TENPO = value
    ''' instead of BETWEEN.
    ''' </summary>
    Public Property EndTenpo() As Integer
        Get
            Return (mintEndTenpo)      'Get
        End Get
        Set(ByVal Value As Integer)   'Set
            mintEndTenpo = Value
        End Set
    End Property
    ''' <summary>
    ''' Lower date bound as a yyyyMMdd number, compared numerically with DELDATE (member count) or
    ''' NYUKAI (new members). The constructor default is 0.
    ''' </summary>
    Public Property StartDate() As Integer
        Get
            Return (mintStartDate)      'Get
        End Get
        Set(ByVal Value As Integer)   'Set
            mintStartDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Upper date bound as a yyyyMMdd number. The constructor default of 99999999 is above any
    ''' eight-digit date, so it leaves the date test open.
    ''' </summary>
    Public Property EndDate() As Integer
        Get
            Return (mintEndDate)      'Get
        End Get
        Set(ByVal Value As Integer)   'Set
            mintEndDate = Value
        End Set
    End Property

#Region "■■■ Metod Name    sub顧客_Clear_All                    "
    '***********************************************************************************************
    '顧客データの初期化
    '***********************************************************************************************
    Public Sub sub顧客_Clear_All()

        ' ReDim discards the old array and leaves a single element, index 0, which every method
        ' here uses as the current customer record. Any values the caller had loaded are lost.
        ReDim mudtKMF(0)

        '初期化

        Dim ii As Integer

        ii = 0
        ' The company code is reset as well, so a caller must set mintKAISYA again after clearing
        ' before any mudtKMF(0)-keyed read or write.
        mudtKMF(ii).mintKAISYA = 0
        mudtKMF(ii).mlngCD = 0                    '顧客コード
        mudtKMF(ii).mlngCCD = 0                    '履歴コード
        mudtKMF(ii).mstrNM = ""                   '顧客漢字名
        mudtKMF(ii).mstrKANA = ""                   '顧客仮名名
        mudtKMF(ii).mstrTEL = ""                   '電話番号
        mudtKMF(ii).mstrKEITAI = ""                   '携帯番号
        mudtKMF(ii).mstrFAX = ""                   'FAX番号
        mudtKMF(ii).mstrMAIL = ""                   'メール
        mudtKMF(ii).mstrMAIL1 = Nothing             'メール１
        mudtKMF(ii).mstrZIPCD = ""                   '郵便番号
        mudtKMF(ii).mstrADDR1 = ""                   '住所１
        mudtKMF(ii).mstrADDR2 = ""                   '住所２
        mudtKMF(ii).mstrADDR3 = ""                   '住所３

        mudtKMF(ii).mlngOYACD = 0                    '親顧客コード
        mudtKMF(ii).mintTENPO = 0                    '加入店舗
        mudtKMF(ii).mintTANTO = 0                    '担当者
        mudtKMF(ii).mlngSYOKAISYA = 0                    '紹介者

        mudtKMF(ii).mintNYUKAI = 0                    '入会日

        mudtKMF(ii).mintSEX = 0                    '性別
        mudtKMF(ii).mintMARR = 0                    '結婚
        mudtKMF(ii).mintTYMD = 0                    '誕生日
        mudtKMF(ii).mintSYKGYO = 0                    '職業
        mudtKMF(ii).mintCHIKU = 0                    '地区
        mudtKMF(ii).mintRANK = 0                    'ランク
        mudtKMF(ii).mintSKUBN1 = 0                    '自由区分１
        mudtKMF(ii).mintSKUBN2 = 0                    '自由区分２
        mudtKMF(ii).mintSKUBN3 = 0                    '自由区分３
        mudtKMF(ii).mintSKUBN4 = 0                    '自由区分４
        mudtKMF(ii).mintSKUBN5 = 0                    '自由区分５
        mudtKMF(ii).mintSKUBN6 = 0                    '自由区分６
        mudtKMF(ii).mintMEIFLG = 0                    '明細フラグ
        mudtKMF(ii).mintDMFLG = 0                    'DMフラグ
        mudtKMF(ii).mintMAILFLG = 0                    'メールフラグ
        mudtKMF(ii).mintBKKUBN = 0                    '売価区分
        mudtKMF(ii).mintKAKFLG = 0                    '売掛フラグ
        mudtKMF(ii).mlngUOYACD = 0                    '売掛親コード
        mudtKMF(ii).mdecGENDO = 0                    '限度額
        mudtKMF(ii).mintSIME1 = 0                    '締日１
        mudtKMF(ii).mintSITE1 = 0                    'サイト１
        mudtKMF(ii).mintSIME2 = 0                    '締日２
        mudtKMF(ii).mintSITE2 = 0                    'サイト２
        mudtKMF(ii).mintSIME3 = 0                    '締日３
        mudtKMF(ii).mintSITE3 = 0                    'サイト３
        mudtKMF(ii).mintSIME4 = 0                    '締日４
        mudtKMF(ii).mintSITE4 = 0                    'サイト４
        mudtKMF(ii).mintKYAKUKUBN = 0                    '得意先区分
        mudtKMF(ii).mintUDATE = 0                    '最終売上日
        mudtKMF(ii).mintPDATE = 0                    'ポイント日
        mudtKMF(ii).mintPOINT = 0                    'ポイント
        mudtKMF(ii).mstrMEMO = Nothing             '備考
        mudtKMF(ii).mintSETDATE = 0                    '登録日
        mudtKMF(ii).mintHENDATE = 0                    '変更日
        mudtKMF(ii).mintDELDATE = 0                    '削除日
        mudtKMF(ii).mintKOSDATE = 0                    '更新日
        mudtKMF(ii).mintKOSTIME = 0                    '更新時間
        mudtKMF(ii).mintTNMTNO = 0                    '登録者コード
        ' PGMID must not be Nothing, because fnc顧客_新規 and fnc顧客_変更 call Trim on it before binding.
        ' This reset keeps it non-Nothing.
        mudtKMF(ii).mstrPGMID = ""                   'プログラムＩＤ
        mudtKMF(ii).mintPTIME = 0                    'ポイント時間
        mudtKMF(ii).mintPRANK = 0                    'ポイント＿ランク
        mudtKMF(ii).mintYukoDate = 0                    '有効期限
        mudtKMF(ii).mintPointNoR = 0                    '預り
        mudtKMF(ii).mintMyCard = 0                    'マイカード
        mudtKMF(ii).mstrKARUTE1 = ""
        mudtKMF(ii).mstrKARUTE2 = ""
        mudtKMF(ii).mstrKARUTE3 = ""
        mudtKMF(ii).mstrKARUTE4 = ""
        mudtKMF(ii).mstrKARUTE5 = ""
        mudtKMF(ii).mstrKARUTE6 = ""
        mudtKMF(ii).mstrKARUTE7 = ""
        mudtKMF(ii).mstrKARUTE8 = ""
        mudtKMF(ii).mstrKARUTE9 = ""
        mudtKMF(ii).mstrKARUTE10 = ""
        mudtKMF(ii).mstrKARUTE11 = ""
        mudtKMF(ii).mstrKARUTE12 = ""

    End Sub

#End Region

#Region "■■■ Metod Name    fncKmf_Check                    "
    '***********************************************************************************************
    '顧客点検用
    '   戻り値    :点検結果G =true   G=False
    '   引数      :無し
    '***********************************************************************************************
    Public Function fncKmf_Check() As Boolean

        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Checks whether customer code mlngCd exists for mintKaisya in any history row, deleted or
        ' not. It puts the name of the first row returned into mstrKmf_Name. With several history
        ' rows and no ORDER BY, which row's name is taken is not fixed.
        Dim pstrSQL As String = ""                          'SQL作成域

        pfncRet = False

        'SQL文作成
        pstrSQL = " SELECT "
        '顧客名
        pstrSQL = pstrSQL & "  NVL(NM, ' ') "
        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        ' The customer code comes from the mlngCd selector, not from mudtKMF(0), and mudtKMF(0) is
        ' not changed.
        pstrSQL = pstrSQL & "   AND CD     = " & mlngCd
        '顧客名
        mstrKmf_Name = ""


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    ' .Item(0) is used because the selected column has no alias. NVL guarantees a
                    ' non-null value for ToString.
                    mstrKmf_Name = .Item(0).ToString         '顧客漢字名
                End If
            End With
        End If


        drdMate.Close()



        'Function 終了
        fncKmf_Check = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    fncKmf_Check_MAXCCD                    "
    '***********************************************************************************************
    '該当顧客情報取得　（最終）
    '   戻り値    :点検結果G =true   G=False
    '   引数      :無し
    '***********************************************************************************************
    Public Function fncKmf_Check_MAXCCD() As Boolean

        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Gets the highest history code of customer mlngCd into mlngCCd and a name into
        ' mstrKmf_Name. Both are separate MAX aggregates, so the name is the largest NM string
        ' among the code's rows and need not come from the row with the highest CCD.
        Dim pstrSQL As String = ""                          'SQL作成域

        pfncRet = False

        'SQL文作成
        pstrSQL = " SELECT "
        '顧客名
        pstrSQL = pstrSQL & "  MAX(NVL(CCD, 0))  AS CCD "
        pstrSQL = pstrSQL & " ,MAX(NVL(NM, ' ')) AS NM "
        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        pstrSQL = pstrSQL & "       KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "   AND CD     = " & mlngCd
        ' GROUP BY CD turns a missing customer into zero rows. The function then returns False
        ' instead of reading a row of nulls, and mlngCCd keeps its previous value.
        pstrSQL = pstrSQL & "   GROUP BY CD "          '■■■ No.027 2014/11/17
        '顧客名
        mstrKmf_Name = ""


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mstrKmf_Name = CStr(.Item("NM"))         '顧客漢字名

                    ' mlngCCd is overwritten here, so the rank updaters and the _CCD send copy
                    ' will target this history row if they are called next.
                    mlngCCd = CLng(.Item("CCD"))        '履歴コード

                End If
            End With
        End If


        drdMate.Close()

        'Function 終了
        fncKmf_Check_MAXCCD = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    fncKmf_Check2                    "
    '***********************************************************************************************
    '顧客点検用
    '   戻り値    :点検結果G =true   G=False
    '   引数      :無し
    '***********************************************************************************************
    Public Function fncKmf_Check2() As Boolean

        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Looks up a single row whose CCD equals mlngCd; the selector field is compared with the
        ' history code here. It stores that row's name in mstrKmf_Name and returns True when the
        ' row exists.
        Dim pstrSQL As String = Nothing                     'SQL作成域

        pfncRet = False

        'SQL文作成
        pstrSQL = "SELECT NVL(NM, ' ')" & vbNewLine
        '表
        pstrSQL = pstrSQL & "FROM KMF" & vbNewLine
        '条件
        pstrSQL = pstrSQL & "WHERE KAISYA = " & mintKaisya & vbNewLine
        ' Unlike fncKmf_Check and fncKmf_Check_MAXCCD, the filter is on CCD, so callers must place
        ' a history code in mlngCd before calling this method.
        pstrSQL = pstrSQL & "  AND CCD = " & mlngCd
        '顧客名
        mstrKmf_Name = ""

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mstrKmf_Name = .Item(0).ToString         '顧客漢字名
                End If
            End With
        End If

        drdMate.Close()

        'Function 終了
        fncKmf_Check2 = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    fnc顧客_get                    "
    '***********************************************************************************************
    '顧客マスターから、データを取得
    '   戻り値    :取得結果
    '***********************************************************************************************
    Public Function fnc顧客_get() As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Loads the full record of customer mudtKMF(0).mlngCD into mudtKMF(0), deleted rows
        ' included. The return value is pblnResult, which is True only when a row was actually
        ' read. With several history rows there is no ORDER BY, so which one is loaded is not
        ' fixed.
        Dim pstrSQL As String = ""                          'SQL作成域
        ' This flag, not pfncRet, is returned, so a read that reports rows but fails to advance
        ' still yields False.
        Dim pblnResult As Boolean = False 'TRUE 取得OK

        pfncRet = False

        'ADD 2011/04/01
        gblnLidea = FncIsLideaOption()

        ' gblnLidea is refreshed by FncIsLideaOption just before this query is built. The same
        ' value decides both whether POINTNOR and MYCARD are selected and whether they are read
        ' back, which keeps the two in step.
        pstrSQL = " SELECT "
        ' Columns are read back by position. Positions 0 to 56 follow exactly this order, so
        ' inserting a column here shifts every later index in the read block below.
        pstrSQL = pstrSQL & "  NVL(CCD       ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(NM        ,' ' ) "                         '文字列　：　NM        (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(KANA      ,' ' ) "                         '文字列　：　KANA      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(TEL       ,' ' ) "                         '文字列　：　TEL       (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(KEITAI    ,' ' ) "                         '文字列　：　KEITAI    (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(FAX       ,' ' ) "                         '文字列　：　FAX       (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(MAIL      ,' ' ) "                         '文字列　：　MAIL      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(MAIL1     ,' ' ) "                         '文字列　：　MAIL1     (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(ZIPCD     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR1     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR2     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR3     ,' ' ) "                         '文字列　：　

        pstrSQL = pstrSQL & " ,NVL(OYACD     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TENPO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TANTO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SYOKAISYA ,0   ) "                         '数値　　：　

        pstrSQL = pstrSQL & " ,NVL(NYUKAI    ,0   ) "                         '数値　　：　

        pstrSQL = pstrSQL & " ,NVL(SEX       ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MARR      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TYMD      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SYKGYO    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(CHIKU     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(RANK      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN1    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN2    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN3    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN4    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN5    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN6    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MEIFLG    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(DMFLG     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MAILFLG   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(BKKUBN    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KAKFLG    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(UOYACD    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(GENDO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME1     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE1     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME2     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE2     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME3     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE3     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME4     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE4     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KYAKUKUBN ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(UDATE     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(PDATE     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(POINT     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MEMO      ,' ' ) "                         '文字列　：　MEMO      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(PTIME     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SETDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(HENDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(DELDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KOSDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KOSTIME   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(PRANK    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(YUKODATE ,0   ) "                         '数値　　：　
        'ADD 2011/04/01
        If gblnLidea = True Then
            'ADD Start 2011/03/31
            pstrSQL = pstrSQL & ",NVL(POINTNOR,0)"
            ' When these two columns are added they become positions 57 and 58. The KARUTE columns
            ' after them are read by alias, so their positions do not matter.
            pstrSQL = pstrSQL & ",NVL(MYCARD,0)"
            'Add End 2011/03/31
        End If
        'ADD Start 2011/04/06
        pstrSQL = pstrSQL & " ,NVL(KARUTE1   ,' ' ) AS KARUTE1 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE2   ,' ' ) AS KARUTE2 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE3   ,' ' ) AS KARUTE3 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE4   ,' ' ) AS KARUTE4 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE5   ,' ' ) AS KARUTE5 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE6   ,' ' ) AS KARUTE6 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE7   ,' ' ) AS KARUTE7 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE8   ,' ' ) AS KARUTE8 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE9   ,' ' ) AS KARUTE9 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE10  ,' ' ) AS KARUTE10 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE11  ,' ' ) AS KARUTE11 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE12  ,' ' ) AS KARUTE12 "
        'ADD End 2011/04/06

        pstrSQL = pstrSQL & " FROM KMF "
        pstrSQL = pstrSQL & " WHERE "
        ' The keys come from mudtKMF(0). The caller sets mintKAISYA and mlngCD and typically
        ' clears the rest first.
        pstrSQL = pstrSQL & "       KAISYA  = " & mudtKMF(0).mintKAISYA
        pstrSQL = pstrSQL & "    AND CD     = " & mudtKMF(0).mlngCD

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    ' CLng, CInt and CDec succeed because every column was wrapped in NVL. A bare
                    ' null would arrive as DBNull and the conversion would throw.
                    mudtKMF(0).mlngCCD = CLng(.Item(0))       '履歴コード
                    mudtKMF(0).mstrNM = CStr(.Item(1))       '顧客漢字名
                    mudtKMF(0).mstrKANA = CStr(.Item(2))       '顧客仮名名
                    mudtKMF(0).mstrTEL = CStr(.Item(3))       '電話番号
                    mudtKMF(0).mstrKEITAI = CStr(.Item(4))       '携帯番号
                    mudtKMF(0).mstrFAX = CStr(.Item(5))       'FAX番号
                    mudtKMF(0).mstrMAIL = CStr(.Item(6))       'メール
                    mudtKMF(0).mstrMAIL1 = CStr(.Item(7))       'メール１
                    mudtKMF(0).mstrZIPCD = CStr(.Item(8))       '郵便番号
                    mudtKMF(0).mstrADDR1 = CStr(.Item(9))       '住所１
                    mudtKMF(0).mstrADDR2 = CStr(.Item(10))       '住所２
                    mudtKMF(0).mstrADDR3 = CStr(.Item(11))       '住所３
                    mudtKMF(0).mlngOYACD = CLng(.Item(12))       '親顧客コード
                    mudtKMF(0).mintTENPO = CInt(.Item(13))       '加入店舗
                    mudtKMF(0).mintTANTO = CInt(.Item(14))       '担当者
                    mudtKMF(0).mlngSYOKAISYA = CLng(.Item(15))       '紹介者
                    mudtKMF(0).mintNYUKAI = CInt(.Item(16))       '入会日

                    mudtKMF(0).mintSEX = CInt(.Item(17))       '性別
                    mudtKMF(0).mintMARR = CInt(.Item(18))       '結婚
                    mudtKMF(0).mintTYMD = CInt(.Item(19))       '誕生日
                    mudtKMF(0).mintSYKGYO = CInt(.Item(20))       '職業
                    mudtKMF(0).mintCHIKU = CInt(.Item(21))       '地区
                    mudtKMF(0).mintRANK = CInt(.Item(22))       'ランク
                    mudtKMF(0).mintSKUBN1 = CInt(.Item(23))       '自由区分１
                    mudtKMF(0).mintSKUBN2 = CInt(.Item(24))       '自由区分２
                    mudtKMF(0).mintSKUBN3 = CInt(.Item(25))       '自由区分３
                    mudtKMF(0).mintSKUBN4 = CInt(.Item(26))       '自由区分４
                    mudtKMF(0).mintSKUBN5 = CInt(.Item(27))       '自由区分５
                    mudtKMF(0).mintSKUBN6 = CInt(.Item(28))       '自由区分６
                    mudtKMF(0).mintMEIFLG = CInt(.Item(29))       '明細フラグ
                    mudtKMF(0).mintDMFLG = CInt(.Item(30))       'DMフラグ
                    mudtKMF(0).mintMAILFLG = CInt(.Item(31))       'メールフラグ
                    mudtKMF(0).mintBKKUBN = CInt(.Item(32))       '売価区分
                    mudtKMF(0).mintKAKFLG = CInt(.Item(33))       '売掛フラグ
                    mudtKMF(0).mlngUOYACD = CLng(.Item(34))       '売掛親コード
                    mudtKMF(0).mdecGENDO = CDec(.Item(35))       '限度額
                    mudtKMF(0).mintSIME1 = CInt(.Item(36))       '締日１
                    mudtKMF(0).mintSITE1 = CInt(.Item(37))       'サイト１
                    mudtKMF(0).mintSIME2 = CInt(.Item(38))       '締日２
                    mudtKMF(0).mintSITE2 = CInt(.Item(39))       'サイト２
                    mudtKMF(0).mintSIME3 = CInt(.Item(40))       '締日３
                    mudtKMF(0).mintSITE3 = CInt(.Item(41))       'サイト３
                    mudtKMF(0).mintSIME4 = CInt(.Item(42))       '締日４
                    mudtKMF(0).mintSITE4 = CInt(.Item(43))       'サイト４
                    mudtKMF(0).mintKYAKUKUBN = CInt(.Item(44))       '得意先区分
                    mudtKMF(0).mintUDATE = CInt(.Item(45))       '最終売上日
                    mudtKMF(0).mintPDATE = CInt(.Item(46))       'ポイント日
                    mudtKMF(0).mintPOINT = CInt(.Item(47))       'ポイント
                    mudtKMF(0).mstrMEMO = CStr(.Item(48))       '備考
                    mudtKMF(0).mintPTIME = CInt(.Item(49))       'ポイント時間
                    mudtKMF(0).mintSETDATE = CInt(.Item(50))       '登録日
                    mudtKMF(0).mintHENDATE = CInt(.Item(51))       '変更日
                    mudtKMF(0).mintDELDATE = CInt(.Item(52))       '削除日
                    mudtKMF(0).mintKOSDATE = CInt(.Item(53))       '更新日
                    mudtKMF(0).mintKOSTIME = CInt(.Item(54))       '更新時間
                    mudtKMF(0).mintPRANK = CInt(.Item(55))       'ポイントランク
                    mudtKMF(0).mintYukoDate = CInt(.Item(56))       '有効期限

                    'ADD 2011/04/01
                    If gblnLidea = True Then
                        ' These positions exist only when the optional columns were selected.
                        ' Reading them unconditionally would be out of range when gblnLidea is
                        ' False.
                        mudtKMF(0).mintPointNoR = CInt(.Item(57))
                        mudtKMF(0).mintMyCard = CInt(.Item(58))
                    End If

                    ' Read by alias, so the KARUTE values stay correct whether or not the two
                    ' optional columns shifted the positions before them.
                    mudtKMF(0).mstrKARUTE1 = CStr(.Item("KARUTE1"))       'カルテ資料１
                    mudtKMF(0).mstrKARUTE2 = CStr(.Item("KARUTE2"))       'カルテ資料２
                    mudtKMF(0).mstrKARUTE3 = CStr(.Item("KARUTE3"))       'カルテ資料３
                    mudtKMF(0).mstrKARUTE4 = CStr(.Item("KARUTE4"))       'カルテ資料４
                    mudtKMF(0).mstrKARUTE5 = CStr(.Item("KARUTE5"))       'カルテ資料５
                    mudtKMF(0).mstrKARUTE6 = CStr(.Item("KARUTE6"))       'カルテ資料６
                    mudtKMF(0).mstrKARUTE7 = CStr(.Item("KARUTE7"))       'カルテ資料７
                    mudtKMF(0).mstrKARUTE8 = CStr(.Item("KARUTE8"))       'カルテ資料８
                    mudtKMF(0).mstrKARUTE9 = CStr(.Item("KARUTE9"))       'カルテ資料９
                    mudtKMF(0).mstrKARUTE10 = CStr(.Item("KARUTE10"))       'カルテ資料１０
                    mudtKMF(0).mstrKARUTE11 = CStr(.Item("KARUTE11"))       'カルテ資料１１
                    mudtKMF(0).mstrKARUTE12 = CStr(.Item("KARUTE12"))       'カルテ資料１２

                    'ADD 2013/02/22
                    pblnResult = True
                Else
                    pblnResult = False
                End If
            End With
        End If


        drdMate.Close()


        ' The result of fncSQL_Read_Exec is not returned. pblnResult alone reflects whether Read
        ' produced a row.
        fnc顧客_get = pblnResult

    End Function


#End Region

#Region "■■■ Metod Name    fnc顧客_get2                    "
    '***********************************************************************************************
    '顧客マスターから、データを取得
    '   戻り値    :取得結果　（履歴コードで取得）
    '***********************************************************************************************
    Public Function fnc顧客_get2() As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                          '戻り値
        ' Loads the full record by history code mudtKMF(0).mlngCCD instead of by customer code.
        ' Position 0 here is CD and fills mlngCD, while mlngCCD keeps the key the caller supplied.
        ' Deleted rows are returned too.
        Dim pstrSQL As String = Nothing                 'SQL作成域
        Dim pblnResult As Boolean = False 'TRUE 取得OK

        pfncRet = False

        'ADD 2011/04/01
        gblnLidea = FncIsLideaOption()

        ' The column order matches fnc顧客_get except that position 0 is CD instead of CCD. Both
        ' readers index 1 to 56 identically.
        pstrSQL = "SELECT NVL(CD,        0)" & vbNewLine _
                & "     ,NVL(NM,      ' ')" & vbNewLine _
                & "     ,NVL(KANA,    ' ')" & vbNewLine _
                & "     ,NVL(TEL,     ' ')" & vbNewLine _
                & "     ,NVL(KEITAI,  ' ')" & vbNewLine _
                & "     ,NVL(FAX,     ' ')" & vbNewLine _
                & "     ,NVL(MAIL,    ' ')" & vbNewLine _
                & "     ,NVL(MAIL1,   ' ')" & vbNewLine _
                & "     ,NVL(ZIPCD,   ' ')" & vbNewLine _
                & "     ,NVL(ADDR1,   ' ')" & vbNewLine _
                & "     ,NVL(ADDR2,   ' ')" & vbNewLine _
                & "     ,NVL(ADDR3,   ' ')" & vbNewLine _
                & "     ,NVL(OYACD,     0)" & vbNewLine _
                & "     ,NVL(TENPO,     0)" & vbNewLine _
                & "     ,NVL(TANTO,     0)" & vbNewLine _
                & "     ,NVL(SYOKAISYA, 0)" & vbNewLine _
                & "     ,NVL(NYUKAI,    0)" & vbNewLine _
                & "     ,NVL(SEX,       0)" & vbNewLine _
                & "     ,NVL(MARR,      0)" & vbNewLine _
                & "     ,NVL(TYMD,      0)" & vbNewLine _
                & "     ,NVL(SYKGYO,    0)" & vbNewLine _
                & "     ,NVL(CHIKU,     0)" & vbNewLine _
                & "     ,NVL(RANK,      0)" & vbNewLine _
                & "     ,NVL(SKUBN1,    0)" & vbNewLine _
                & "     ,NVL(SKUBN2,    0)" & vbNewLine _
                & "     ,NVL(SKUBN3,    0)" & vbNewLine _
                & "     ,NVL(SKUBN4,    0)" & vbNewLine _
                & "     ,NVL(SKUBN5,    0)" & vbNewLine _
                & "     ,NVL(SKUBN6,    0)" & vbNewLine _
                & "     ,NVL(MEIFLG,    0)" & vbNewLine _
                & "     ,NVL(DMFLG,     0)" & vbNewLine _
                & "     ,NVL(MAILFLG,   0)" & vbNewLine _
                & "     ,NVL(BKKUBN,    0)" & vbNewLine _
                & "     ,NVL(KAKFLG,    0)" & vbNewLine _
                & "     ,NVL(UOYACD,    0)" & vbNewLine _
                & "     ,NVL(GENDO,     0)" & vbNewLine _
                & "     ,NVL(SIME1,     0)" & vbNewLine _
                & "     ,NVL(SITE1,     0)" & vbNewLine _
                & "     ,NVL(SIME2,     0)" & vbNewLine _
                & "     ,NVL(SITE2,     0)" & vbNewLine _
                & "     ,NVL(SIME3,     0)" & vbNewLine _
                & "     ,NVL(SITE3,     0)" & vbNewLine _
                & "     ,NVL(SIME4,     0)" & vbNewLine _
                & "     ,NVL(SITE4,     0)" & vbNewLine _
                & "     ,NVL(KYAKUKUBN, 0)" & vbNewLine _
                & "     ,NVL(UDATE,     0)" & vbNewLine _
                & "     ,NVL(PDATE,     0)" & vbNewLine _
                & "     ,NVL(POINT,     0)" & vbNewLine _
                & "     ,NVL(MEMO,    ' ')" & vbNewLine _
                & "     ,NVL(PTIME,     0)" & vbNewLine _
                & "     ,NVL(SETDATE,   0)" & vbNewLine _
                & "     ,NVL(HENDATE,   0)" & vbNewLine _
                & "     ,NVL(DELDATE,   0)" & vbNewLine _
                & "     ,NVL(KOSDATE,   0)" & vbNewLine _
                & "     ,NVL(KOSTIME,   0)" & vbNewLine _
                & "     ,NVL(PRANK ,   0)" & vbNewLine _
                & "     ,NVL(YUKODATE,   0)" & vbNewLine
        'ADD 2011/04/01
        If gblnLidea = True Then
            'ADD Start 2011/03/31
            pstrSQL = pstrSQL & ",NVL(POINTNOR,0)"
            pstrSQL = pstrSQL & ",NVL(MYCARD,0)"
            'Add End 2011/03/31
        End If

        'ADD Start 2011/04/06
        pstrSQL = pstrSQL & " ,NVL(KARUTE1   ,' ' ) AS KARUTE1 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE2   ,' ' ) AS KARUTE2 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE3   ,' ' ) AS KARUTE3 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE4   ,' ' ) AS KARUTE4 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE5   ,' ' ) AS KARUTE5 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE6   ,' ' ) AS KARUTE6 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE7   ,' ' ) AS KARUTE7 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE8   ,' ' ) AS KARUTE8 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE9   ,' ' ) AS KARUTE9 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE10  ,' ' ) AS KARUTE10 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE11  ,' ' ) AS KARUTE11 "
        pstrSQL = pstrSQL & " ,NVL(KARUTE12  ,' ' ) AS KARUTE12 "
        'ADD End 2011/04/06

        pstrSQL = pstrSQL & " FROM KMF WHERE KAISYA=" & mudtKMF(0).mintKAISYA
        ' CCD identifies the row, so this read is deterministic where fnc顧客_get's read by CD is
        ' not.
        pstrSQL = pstrSQL & " AND CCD=" & mudtKMF(0).mlngCCD


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)


        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mudtKMF(0).mlngCD = CLng(.Item(0))                                           '顧客コード
                    mudtKMF(0).mstrNM = CStr(.Item(1))                                          '顧客漢字名

                    mudtKMF(0).mstrKANA = CStr(.Item(2))                                          '顧客仮名名
                    mudtKMF(0).mstrTEL = CStr(.Item(3))                                          '電話番号
                    mudtKMF(0).mstrKEITAI = CStr(.Item(4))                                          '携帯番号
                    mudtKMF(0).mstrFAX = CStr(.Item(5))                                          'FAX番号
                    mudtKMF(0).mstrMAIL = CStr(.Item(6))                                          'メール
                    mudtKMF(0).mstrMAIL1 = CStr(.Item(7))                                          'メール１
                    mudtKMF(0).mstrZIPCD = CStr(.Item(8))                                          '郵便番号
                    mudtKMF(0).mstrADDR1 = CStr(.Item(9))                                          '住所１
                    mudtKMF(0).mstrADDR2 = CStr(.Item(10))                                         '住所２
                    mudtKMF(0).mstrADDR3 = CStr(.Item(11))                                         '住所３
                    mudtKMF(0).mlngOYACD = CLng(.Item(12))                                         '親顧客コード
                    mudtKMF(0).mintTENPO = CInt(.Item(13))                                         '加入店舗
                    mudtKMF(0).mintTANTO = CInt(.Item(14))                                         '担当者
                    mudtKMF(0).mlngSYOKAISYA = CLng(.Item(15))                                         '紹介者
                    mudtKMF(0).mintNYUKAI = CInt(.Item(16))                                         '入会日

                    mudtKMF(0).mintSEX = CInt(.Item(17))                                         '性別
                    mudtKMF(0).mintMARR = CInt(.Item(18))                                         '結婚
                    mudtKMF(0).mintTYMD = CInt(.Item(19))                                         '誕生日
                    mudtKMF(0).mintSYKGYO = CInt(.Item(20))                                         '職業
                    mudtKMF(0).mintCHIKU = CInt(.Item(21))                                         '地区
                    mudtKMF(0).mintRANK = CInt(.Item(22))                                         'ランク
                    mudtKMF(0).mintSKUBN1 = CInt(.Item(23))                                         '自由区分１
                    mudtKMF(0).mintSKUBN2 = CInt(.Item(24))                                         '自由区分２
                    mudtKMF(0).mintSKUBN3 = CInt(.Item(25))                                         '自由区分３
                    mudtKMF(0).mintSKUBN4 = CInt(.Item(26))                                         '自由区分４
                    mudtKMF(0).mintSKUBN5 = CInt(.Item(27))                                         '自由区分５
                    mudtKMF(0).mintSKUBN6 = CInt(.Item(28))                                         '自由区分６
                    mudtKMF(0).mintMEIFLG = CInt(.Item(29))                                         '明細フラグ
                    mudtKMF(0).mintDMFLG = CInt(.Item(30))                                         'DMフラグ
                    mudtKMF(0).mintMAILFLG = CInt(.Item(31))                                         'メールフラグ
                    mudtKMF(0).mintBKKUBN = CInt(.Item(32))                                         '売価区分
                    mudtKMF(0).mintKAKFLG = CInt(.Item(33))                                         '売掛フラグ
                    mudtKMF(0).mlngUOYACD = CLng(.Item(34))                                         '売掛親コード
                    mudtKMF(0).mdecGENDO = CDec(.Item(35))                                         '限度額
                    mudtKMF(0).mintSIME1 = CInt(.Item(36))                                         '締日１
                    mudtKMF(0).mintSITE1 = CInt(.Item(37))                                         'サイト１
                    mudtKMF(0).mintSIME2 = CInt(.Item(38))                                         '締日２
                    mudtKMF(0).mintSITE2 = CInt(.Item(39))                                         'サイト２
                    mudtKMF(0).mintSIME3 = CInt(.Item(40))                                         '締日３
                    mudtKMF(0).mintSITE3 = CInt(.Item(41))                                         'サイト３
                    mudtKMF(0).mintSIME4 = CInt(.Item(42))                                         '締日４
                    mudtKMF(0).mintSITE4 = CInt(.Item(43))                                         'サイト４
                    mudtKMF(0).mintKYAKUKUBN = CInt(.Item(44))                                         '得意先区分
                    mudtKMF(0).mintUDATE = CInt(.Item(45))                                         '最終売上日
                    mudtKMF(0).mintPDATE = CInt(.Item(46))                                         'ポイント日
                    mudtKMF(0).mintPOINT = CInt(.Item(47))                                         'ポイント
                    mudtKMF(0).mstrMEMO = CStr(.Item(48))                                         '備考
                    mudtKMF(0).mintPTIME = CInt(.Item(49))                                         'ポイント時間
                    mudtKMF(0).mintSETDATE = CInt(.Item(50))                                         '登録日
                    mudtKMF(0).mintHENDATE = CInt(.Item(51))                                         '変更日
                    mudtKMF(0).mintDELDATE = CInt(.Item(52))                                         '削除日
                    mudtKMF(0).mintKOSDATE = CInt(.Item(53))                                         '更新日
                    mudtKMF(0).mintKOSTIME = CInt(.Item(54))                                         '更新時間
                    mudtKMF(0).mintPRANK = CInt(.Item(55))                                         'ポイントランク
                    mudtKMF(0).mintYukoDate = CInt(.Item(56))                                         '有効期限

                    'ADD 2011/04/04
                    If gblnLidea = True Then
                        mudtKMF(0).mintPointNoR = CInt(.Item(57))
                        mudtKMF(0).mintMyCard = CInt(.Item(58))
                    End If

                    mudtKMF(0).mstrKARUTE1 = CStr(.Item("KARUTE1"))       'カルテ資料１
                    mudtKMF(0).mstrKARUTE2 = CStr(.Item("KARUTE2"))       'カルテ資料２
                    mudtKMF(0).mstrKARUTE3 = CStr(.Item("KARUTE3"))       'カルテ資料３
                    mudtKMF(0).mstrKARUTE4 = CStr(.Item("KARUTE4"))       'カルテ資料４
                    mudtKMF(0).mstrKARUTE5 = CStr(.Item("KARUTE5"))       'カルテ資料５
                    mudtKMF(0).mstrKARUTE6 = CStr(.Item("KARUTE6"))       'カルテ資料６
                    mudtKMF(0).mstrKARUTE7 = CStr(.Item("KARUTE7"))       'カルテ資料７
                    mudtKMF(0).mstrKARUTE8 = CStr(.Item("KARUTE8"))       'カルテ資料８
                    mudtKMF(0).mstrKARUTE9 = CStr(.Item("KARUTE9"))       'カルテ資料９
                    mudtKMF(0).mstrKARUTE10 = CStr(.Item("KARUTE10"))       'カルテ資料１０
                    mudtKMF(0).mstrKARUTE11 = CStr(.Item("KARUTE11"))       'カルテ資料１１
                    mudtKMF(0).mstrKARUTE12 = CStr(.Item("KARUTE12"))       'カルテ資料１２

                    'ADD 2013/02/22
                    pblnResult = True
                Else
                    pblnResult = False
                End If
            End With
        End If


        drdMate.Close()

        ' The method returns the read flag, which is False when nothing was read.
        fnc顧客_get2 = pblnResult

    End Function

#End Region

#Region "■■■ Metod Name    fncSQL_DataTable_Index_Get                    "

    ''' <summary>
    ''' Lists code and name of every KMF row in the company, sorted by code. Each history row is a
    ''' separate row and deleted rows are included, so a customer with several history rows appears
    ''' several times.
    ''' </summary>
    Public Function fncSQL_DataTable_Index_Get(ByRef DBTable As DataTable) As Boolean
        '***********************************************************************************************
        '顧客インデックス（コード/名称実行）
        '   戻り値    :True   :OK   :False  :NG
        '   引数      :ByRef DBTable As DataTable     ：表   再接続時の表名称 
        '***********************************************************************************************
        '--------------------------------------------------
        Dim pfncRet As Boolean = False                              '戻り値
        ' ORDER BY 1 sorts on the first select column, CD. Rows with the same CD come out in no
        ' fixed order.
        Dim pstrSQL As String = ""                          'SQL作成域

        '顧客コード/名称
        pstrSQL = " SELECT NVL(CD, 0) AS CD, NVL(NM, ' ') AS NM FROM KMF WHERE KAISYA = " & mintKaisya

        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1 "

        DBTable.Clear()
        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        fncSQL_DataTable_Index_Get = pfncRet

    End Function
#End Region


#Region "■■■ Metod Name    fncSQL_DataTable_Index_Get_1                    "

    ''' <summary>
    ''' Same index collapsed to one row per customer code. NM is the largest name string among that
    ''' code's history rows, deleted ones included.
    ''' </summary>
    Public Function fncSQL_DataTable_Index_Get_1(ByRef DBTable As DataTable) As Boolean

        '***********************************************************************************************
        '顧客インデックス（コード/名称実行）
        '   戻り値    :True   :OK   :False  :NG
        '   引数      :ByRef DBTable As DataTable     ：表   再接続時の表名称 
        '***********************************************************************************************


        '--------------------------------------------------
        Dim pfncRet As Boolean = False                              '戻り値
        Dim pstrSQL As String = ""                          'SQL作成域

        '顧客コード/名称
        pstrSQL = " SELECT NVL(CD, 0) AS CD "
        pstrSQL = pstrSQL & "      ,MAX(NVL(NM, ' ')) AS NM "
        pstrSQL = pstrSQL & "  FROM KMF WHERE KAISYA = " & mintKaisya

        ' GROUP BY gives one row per code, so the result can be used where unique codes are
        ' needed.
        pstrSQL = pstrSQL & " GROUP BY CD "

        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1 "

        DBTable.Clear()
        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        fncSQL_DataTable_Index_Get_1 = pfncRet

    End Function
#End Region


#Region "■■■ Metod Name    fncSQL_DataTable_Index_Get2                    "
    '***********************************************************************************************
    '顧客インデックス（コード/名称実行）
    '   戻り値    :True   :OK   :False  :NG
    '   引数      :ByRef: DBTable As DataTable ：表   再接続時の表名称 
    '***********************************************************************************************
    Public Function fncSQL_DataTable_Index_Get2(ByRef DBTable As DataTable) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = False                  '戻り値
        ' Index by history code. CCD is returned under the alias CD, so consumers see the same
        ' column names as fncSQL_DataTable_Index_Get, but the values are history codes.
        Dim pstrSQL As String = Nothing                 'SQL作成域

        '顧客コード/名称
        pstrSQL = "SELECT NVL(CCD,  0) AS CD," & vbNewLine _
                & "      NVL(NM, ' ') AS NM" & vbNewLine _
                & "FROM KMF" & vbNewLine _
                & "WHERE KAISYA = " & mintKaisya & vbNewLine _
                & "ORDER BY CCD"

        DBTable.Clear()
        'Connectionオブジェクト作成
        Try

            With mcmdMate
                .CommandText = pstrSQL
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader


            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then drdMate.Close()

        fncSQL_DataTable_Index_Get2 = pfncRet

    End Function


#End Region
#Region "■■■ Metod Name    fncGetByCCD                                "

    ''' <summary>
    ''' Looks up a row by company and history code and copies its CD and NM into mudtKMF(0). It
    ''' returns True when the row exists; on a miss mudtKMF(0) is left as it was.
    ''' </summary>
    Public Function fncGetByCCD(lngCCD As Long) As Boolean
        '***********************************************************************************************
        '履歴コードから顧客コードと名称を取得
        '***********************************************************************************************

        Dim pstSQL As String = ""
        ' The function name doubles as the result variable. It is overwritten with the read result
        ' two lines below.
        fncGetByCCD = False

        pstSQL = pstSQL & " SELECT NVL(CD, 0), NVL(NM, ' ') "
        pstSQL = pstSQL & " FROM KMF "
        pstSQL = pstSQL & " WHERE "
        pstSQL = pstSQL & "       KAISYA = " & mintKaisya.ToString
        pstSQL = pstSQL & "   AND CCD     = " & lngCCD.ToString

        ' The reader is left open by fncSQL_Read_Exec and is closed at the end of this method
        ' regardless of the result.
        fncGetByCCD = fncSQL_Read_Exec(pstSQL)

        If fncGetByCCD = True Then
            With drdMate
                '読込
                If .Read Then
                    mudtKMF(0).mlngCD = CLng(.Item(0))
                    mudtKMF(0).mstrNM = CStr(.Item(1))
                End If
            End With
        End If


        drdMate.Close()

    End Function
#End Region

#Region "■■■ Metod Name    Constractor                    "
    ''' <summary>
    ''' Starts with an empty current record and with the store and date ranges at their widest
    ''' values. fncSQL_Get_MemberCount and fncSQL_Get_NewMember treat exactly 0 to 99999 as all
    ''' stores, so these defaults mean no store filter.
    ''' </summary>
    Public Sub New()
        '***********************************************************************************************
        '構築
        '   引数      :
        '***********************************************************************************************
        Call sub顧客_Clear_All()
        mintStartTenpo = 0
        mintEndTenpo = 99999
        mintStartDate = 0
        ' 99999999 is above any eight-digit yyyyMMdd value, so the default end date never excludes
        ' a row.
        mintEndDate = 99999999
    End Sub

#End Region

#Region "■■■ Metod Name    fncSQL_Get_MemberCount                                "
    ''' <summary>
    ''' Counts members per store. A customer code counts once per store in which it has a history
    ''' row that joined by mintEndDate and was still present at mintStartDate, meaning not deleted
    ''' or deleted on or after that date.
    ''' </summary>
    Public Function fncSQL_Get_MemberCount(ByRef DBTable As DataTable) As Boolean

        Dim pfncRet As Boolean = False                              '戻り値
        Dim pstrSQL As String = Nothing                         'SQL作成域

        ' DISTINCT on (TENPO, CD) keeps several history rows of one customer at one store from
        ' being counted more than once. A customer whose rows carry two different stores is
        ' counted at both.
        pstrSQL = "SELECT NVL(TENPO, 0) AS TENPO, COUNT(*) AS MEMSUU" & vbNewLine _
                & "FROM (" & vbNewLine _
                & "  SELECT DISTINCT NVL(TENPO, 0) AS TENPO, NVL(CD, 0) " & vbNewLine _
                & "  FROM KMF" & vbNewLine _
                & "  WHERE  KAISYA = " & mintKaisya & vbNewLine _
                & "    AND (DELDATE = 0 OR DELDATE >= " & mintStartDate & ")" & vbNewLine _
                & "    AND NYUKAI <= " & mintEndDate


        ' The empty branch means the default range adds no store condition. For example,
        ' StartTenpo = EndTenpo = 3 adds TENPO = 3, and StartTenpo = 1, EndTenpo = 5 adds TENPO
        ' BETWEEN 1 AND 5.
        If mintStartTenpo = 0 And mintEndTenpo = 99999 Then

        ElseIf mintStartTenpo = mintEndTenpo Then
            pstrSQL = pstrSQL & "    AND TENPO = " & mintStartTenpo & vbNewLine
        Else
            pstrSQL = pstrSQL & "    AND TENPO BETWEEN " & mintStartTenpo & " AND " & mintEndTenpo & vbNewLine
        End If

        ' The store filter belongs inside the parenthesised subquery, so it must be appended
        ' before this closing bracket.
        pstrSQL = pstrSQL & " ) " & vbNewLine
        pstrSQL = pstrSQL & " GROUP BY TENPO "


        DBTable.Clear()
        'Connectionオブジェクト作成
        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了
        fncSQL_Get_MemberCount = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    fncSQL_Get_NewMember                                "
    ''' <summary>
    ''' Counts history rows per store that joined inside [mintStartDate, mintEndDate] and were not
    ''' deleted by mintEndDate. Unlike fncSQL_Get_MemberCount there is no DISTINCT, so every
    ''' qualifying history row is counted.
    ''' </summary>
    Public Function fncSQL_Get_NewMember(ByRef DBTable As DataTable) As Boolean

        Dim pfncRet As Boolean = False                              '戻り値
        Dim pstrSQL As String = Nothing                         'SQL作成域


        ' + binds tighter than &, but every + here joins two strings, so the text comes out the
        ' same as it would with & throughout.
        pstrSQL = "SELECT NVL(TENPO, 0) AS TENPO, COUNT(*) AS MEMSUU" + vbNewLine _
                + "FROM (" _
                + "  SELECT NVL(TENPO, 0) TENPO, NVL(CD, 0)" + vbNewLine _
                + "  FROM KMF" + vbNewLine _
                + "  WHERE KAISYA = " & mintKaisya & vbNewLine _
                + "    AND (DELDATE = 0 OR DELDATE > " & mintEndDate & ")" & vbNewLine _
                + "    AND NYUKAI BETWEEN " & mintStartDate & " AND " & mintEndDate & vbNewLine

        ' Same store-filter rule as the member count: the default range adds nothing, an equal
        ' pair adds equality, and anything else adds BETWEEN.
        If mintStartTenpo = 0 And mintEndTenpo = 99999 Then

        ElseIf mintStartTenpo = mintEndTenpo Then
            pstrSQL = pstrSQL & "    AND TENPO = " & mintStartTenpo & vbNewLine

        Else
            pstrSQL = pstrSQL & "    AND TENPO BETWEEN " & mintStartTenpo & " AND " & mintEndTenpo & vbNewLine

        End If

        pstrSQL = pstrSQL & " ) " & vbNewLine

        pstrSQL = pstrSQL + "GROUP BY TENPO"

        DBTable.Clear()
        'Connectionオブジェクト作成
        Try

            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了
        fncSQL_Get_NewMember = pfncRet

    End Function

#End Region
    ''' <summary>
    ''' Loads the full record of the live row (DELDATE 0) of customer mudtKMF(0).mlngCD into
    ''' mudtKMF(0). The KARUTE columns are not selected, so those fields keep their previous values.
    ''' The return is True whenever the read reported rows.
    ''' </summary>
    Public Function fnc顧客_get_new_ccd_data() As Boolean
        '***********************************************************************************************
        '顧客マスターから、有効データを取得
        '   戻り値    :取得結果
        '***********************************************************************************************
        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        Dim pstrSQL As String = ""                          'SQL作成域

        pfncRet = False

        'ADD 2011/04/01
        gblnLidea = FncIsLideaOption()

        pstrSQL = " SELECT "
        pstrSQL = pstrSQL & "  NVL(CCD       ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(NM        ,' ' ) "                         '文字列　：　NM        (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(KANA      ,' ' ) "                         '文字列　：　KANA      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(TEL       ,' ' ) "                         '文字列　：　TEL       (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(KEITAI    ,' ' ) "                         '文字列　：　KEITAI    (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(FAX       ,' ' ) "                         '文字列　：　FAX       (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(MAIL      ,' ' ) "                         '文字列　：　MAIL      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(MAIL1     ,' ' ) "                         '文字列　：　MAIL1     (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(ZIPCD     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR1     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR2     ,' ' ) "                         '文字列　：　
        pstrSQL = pstrSQL & " ,NVL(ADDR3     ,' ' ) "                         '文字列　：　

        pstrSQL = pstrSQL & " ,NVL(OYACD     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TENPO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TANTO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SYOKAISYA ,0   ) "                         '数値　　：　

        pstrSQL = pstrSQL & " ,NVL(NYUKAI    ,0   ) "                         '数値　　：　

        pstrSQL = pstrSQL & " ,NVL(SEX       ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MARR      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(TYMD      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SYKGYO    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(CHIKU     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(RANK      ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN1    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN2    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN3    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN4    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN5    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SKUBN6    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MEIFLG    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(DMFLG     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MAILFLG   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(BKKUBN    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KAKFLG    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(UOYACD    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(GENDO     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME1     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE1     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME2     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE2     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME3     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE3     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SIME4     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SITE4     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KYAKUKUBN ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(UDATE     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(PDATE     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(POINT     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(MEMO      ,' ' ) "                         '文字列　：　MEMO      (アステリクス)
        pstrSQL = pstrSQL & " ,NVL(PTIME     ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(SETDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(HENDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(DELDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KOSDATE   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(KOSTIME   ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(PRANK    ,0   ) "                         '数値　　：　
        pstrSQL = pstrSQL & " ,NVL(YUKODATE ,0   ) "                         '数値　　：　
        'ADD 2011/04/01
        If gblnLidea = True Then
            'ADD Start 2011/03/31
            pstrSQL = pstrSQL & ",NVL(POINTNOR,0)"
            pstrSQL = pstrSQL & ",NVL(MYCARD,0)"
            'Add End 2011/03/31
        End If

        pstrSQL = pstrSQL & " FROM KMF WHERE KAISYA=" & mudtKMF(0).mintKAISYA
        pstrSQL = pstrSQL & " AND CD=" & mudtKMF(0).mlngCD
        ' If a code has more than one live history row, the first one returned is used; there is
        ' no ORDER BY to fix which.
        pstrSQL = pstrSQL & " AND DELDATE=0"

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    mudtKMF(0).mlngCCD = CLng(.Item(0))       '履歴コード
                    mudtKMF(0).mstrNM = CStr(.Item(1))       '顧客漢字名
                    mudtKMF(0).mstrKANA = CStr(.Item(2))       '顧客仮名名
                    mudtKMF(0).mstrTEL = CStr(.Item(3))       '電話番号
                    mudtKMF(0).mstrKEITAI = CStr(.Item(4))       '携帯番号
                    mudtKMF(0).mstrFAX = CStr(.Item(5))       'FAX番号
                    mudtKMF(0).mstrMAIL = CStr(.Item(6))       'メール
                    mudtKMF(0).mstrMAIL1 = CStr(.Item(7))       'メール１
                    mudtKMF(0).mstrZIPCD = CStr(.Item(8))       '郵便番号
                    mudtKMF(0).mstrADDR1 = CStr(.Item(9))       '住所１
                    mudtKMF(0).mstrADDR2 = CStr(.Item(10))       '住所２
                    mudtKMF(0).mstrADDR3 = CStr(.Item(11))       '住所３
                    mudtKMF(0).mlngOYACD = CLng(.Item(12))       '親顧客コード
                    mudtKMF(0).mintTENPO = CInt(.Item(13))       '加入店舗
                    mudtKMF(0).mintTANTO = CInt(.Item(14))       '担当者
                    mudtKMF(0).mlngSYOKAISYA = CLng(.Item(15))       '紹介者
                    mudtKMF(0).mintNYUKAI = CInt(.Item(16))       '入会日

                    mudtKMF(0).mintSEX = CInt(.Item(17))       '性別
                    mudtKMF(0).mintMARR = CInt(.Item(18))       '結婚
                    mudtKMF(0).mintTYMD = CInt(.Item(19))       '誕生日
                    mudtKMF(0).mintSYKGYO = CInt(.Item(20))       '職業
                    mudtKMF(0).mintCHIKU = CInt(.Item(21))       '地区
                    mudtKMF(0).mintRANK = CInt(.Item(22))       'ランク
                    mudtKMF(0).mintSKUBN1 = CInt(.Item(23))       '自由区分１
                    mudtKMF(0).mintSKUBN2 = CInt(.Item(24))       '自由区分２
                    mudtKMF(0).mintSKUBN3 = CInt(.Item(25))       '自由区分３
                    mudtKMF(0).mintSKUBN4 = CInt(.Item(26))       '自由区分４
                    mudtKMF(0).mintSKUBN5 = CInt(.Item(27))       '自由区分５
                    mudtKMF(0).mintSKUBN6 = CInt(.Item(28))       '自由区分６
                    mudtKMF(0).mintMEIFLG = CInt(.Item(29))       '明細フラグ
                    mudtKMF(0).mintDMFLG = CInt(.Item(30))       'DMフラグ
                    mudtKMF(0).mintMAILFLG = CInt(.Item(31))       'メールフラグ
                    mudtKMF(0).mintBKKUBN = CInt(.Item(32))       '売価区分
                    mudtKMF(0).mintKAKFLG = CInt(.Item(33))       '売掛フラグ
                    mudtKMF(0).mlngUOYACD = CLng(.Item(34))       '売掛親コード
                    mudtKMF(0).mdecGENDO = CDec(.Item(35))       '限度額
                    mudtKMF(0).mintSIME1 = CInt(.Item(36))       '締日１
                    mudtKMF(0).mintSITE1 = CInt(.Item(37))       'サイト１
                    mudtKMF(0).mintSIME2 = CInt(.Item(38))       '締日２
                    mudtKMF(0).mintSITE2 = CInt(.Item(39))       'サイト２
                    mudtKMF(0).mintSIME3 = CInt(.Item(40))       '締日３
                    mudtKMF(0).mintSITE3 = CInt(.Item(41))       'サイト３
                    mudtKMF(0).mintSIME4 = CInt(.Item(42))       '締日４
                    mudtKMF(0).mintSITE4 = CInt(.Item(43))       'サイト４
                    mudtKMF(0).mintKYAKUKUBN = CInt(.Item(44))       '得意先区分
                    mudtKMF(0).mintUDATE = CInt(.Item(45))       '最終売上日
                    mudtKMF(0).mintPDATE = CInt(.Item(46))       'ポイント日
                    mudtKMF(0).mintPOINT = CInt(.Item(47))       'ポイント
                    mudtKMF(0).mstrMEMO = CStr(.Item(48))       '備考
                    mudtKMF(0).mintPTIME = CInt(.Item(49))       'ポイント時間
                    mudtKMF(0).mintSETDATE = CInt(.Item(50))       '登録日
                    mudtKMF(0).mintHENDATE = CInt(.Item(51))       '変更日
                    mudtKMF(0).mintDELDATE = CInt(.Item(52))       '削除日
                    mudtKMF(0).mintKOSDATE = CInt(.Item(53))       '更新日
                    mudtKMF(0).mintKOSTIME = CInt(.Item(54))       '更新時間
                    mudtKMF(0).mintPRANK = CInt(.Item(55))       'ポイントランク
                    mudtKMF(0).mintYukoDate = CInt(.Item(56))       '有効期限

                    'ADD 2011/04/01
                    If gblnLidea = True Then
                        mudtKMF(0).mintPointNoR = CInt(.Item(57))
                        mudtKMF(0).mintMyCard = CInt(.Item(58))
                    End If

                    ' pfncRet is already True when this branch is reached. A reader with rows
                    ' whose Read still fails also returns True, leaving mudtKMF(0) unchanged.
                    pfncRet = True
                End If
            End With
        End If


        drdMate.Close()


        'Function 終了

        fnc顧客_get_new_ccd_data = pfncRet

    End Function

#Region "■■■ Metod Name    FncIsLideaOption                    "

    '***********************************************************************************************
    'Twins Lidea対応
    '   戻り値    :True   : Lidea
    '             :False  : Twins
    '   引数      :
    '***********************************************************************************************
    Public gblnLidea As Boolean = False
    ''' <summary>
    ''' Detects whether KMF has a MYCARD column in the current schema by querying USER_TAB_COLUMNS,
    ''' and caches a True answer in gblnLidea. Once True, later calls return without querying; a
    ''' False answer is queried again on every call. The insert, change and full-read methods call
    ''' it first so their column lists match the table.
    ''' </summary>
    Public Function FncIsLideaOption() As Boolean
        'Add 2011/03/21
        If gblnLidea = True Then Return True
        'Add End 2011/03/21

        Try
            ' Resetting before the query means an exception leaves the flag False, and the caller
            ' then builds SQL without the two optional columns.
            gblnLidea = False

            'CommandText設定
            With mcmdMate
                'CommandText設定（Table有無）
                .CommandText = "SELECT 'X' FROM USER_TAB_COLUMNS WHERE TABLE_NAME='KMF' AND COLUMN_NAME='MYCARD'"
                'Connection設定
                .Connection = mcnnMate
                '■■■ No.028 2014/12/11  Point制
                If Not (mtrnOracle Is Nothing) Then
                    ' When a transaction exists, the command is attached to it. That Transaction
                    ' setting stays on mcmdMate for every later statement until something changes
                    ' it.
                    .Transaction = mtrnOracle
                End If

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            'データがあった
            If drdMate.HasRows = True Then
                gblnLidea = True
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, mcmdMate.CommandText, Nothing)
            Return False

        Finally
            ' The Finally closes the reader on every path, including the early Returns above.
            ' Callers therefore never need to close after this method.
            If drdMate Is Nothing = False Then
                If drdMate.IsClosed = False Then
                    drdMate.Close()
                End If
            End If
        End Try

    End Function

#End Region


#Region "■■■ Metod Name    FncKMF_DataTable_Get                    "
    '***********************************************************************************************
    '店舗別顧客インデックス（コード実行）
    '   戻り値    :True   :OK   :False  :NG
    '   引数      :ByRef DBTable As DataTable     ：表   再接続時の表名称 
    '***********************************************************************************************
    Public Function FncKMF_DataTable_Get(ByRef DBTable As DataTable, _
                                              ByVal blnItem As Boolean, _
                                              ByVal blnAll As Boolean, _
                                              ByVal intStart As Integer, _
                                              ByVal intEnd As Integer _
                                              ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                          '戻り値
        ' Builds a store–customer list. With blnItem, every store in [intStart, intEnd] is paired
        ' with every KMF row of the company; there is no condition joining A to B, so this is a
        ' full cross product of stores and history rows. With blnAll, each distinct customer code
        ' is added once under store 99999. Rows are sorted by store, then by customer code.
        Dim pstrSQL As String = ""

        pfncRet = False

        If blnItem = True Then
            pstrSQL = " SELECT  NVL(A.CD,   0) AS TENPO"
            pstrSQL = pstrSQL & "       ,NVL(B.CD,   0) AS KMF "
            pstrSQL = pstrSQL & "  FROM TENPO A , KMF B "
            '条件
            pstrSQL = pstrSQL & " WHERE A.KAISYA = " & mintKaisya
            pstrSQL = pstrSQL & " And  B.KAISYA = " & mintKaisya
            pstrSQL = pstrSQL & "   AND A.CD BETWEEN " & intStart & " AND " & intEnd
        End If

        ' UNION ALL is inserted only when both halves are present. With neither flag set, the text
        ' is just the ORDER BY, the execute fails, and the method returns False after logging.
        If blnItem = True And blnAll = True Then
            pstrSQL = pstrSQL & "UNION ALL  "
        End If
        If blnAll = True Then
            ' The fixed value 99999 marks the all-customers block. ORDER BY 1 places that block
            ' after any store code smaller than 99999.
            pstrSQL = pstrSQL & " SELECT  99999             AS TENPO"
            pstrSQL = pstrSQL & "        ,NVL(A.KMF,   0)   AS KMF"
            pstrSQL = pstrSQL & " FROM "
            pstrSQL = pstrSQL & " (SELECT  DISTINCT(NVL(A.CD,   0)) AS KMF "
            pstrSQL = pstrSQL & "    FROM  KMF A WHERE A.KAISYA = " & mintKaisya & ") A "
        End If

        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1,2 "

        DBTable.Clear()
        'Connectionオブジェクト作成
        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader


            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了
        FncKMF_DataTable_Get = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    FncKMF_DataTable_Get_A                    "
    '***********************************************************************************************
    '店舗別顧客インデックス（コード実行）
    '   戻り値    :True   :OK   :False  :NG
    '   引数      :ByRef DBTable As DataTable     ：表   再接続時の表名称 
    '***********************************************************************************************
    Public Function FncKMF_DataTable_Get_A(ByRef DBTable As DataTable, _
                                                  ByVal intType As Integer, _
                                                  ByVal blnItem As Boolean, _
                                                  ByVal blnAll As Boolean, _
                                                  ByVal intTENPO_S As Integer, _
                                                  ByVal intTENPO_E As Integer, _
                                                  ByVal lngKYAKU_S As Long, _
                                                  ByVal lngKYAKU_E As Long _
                                               ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean                          '戻り値
        ' Like FncKMF_DataTable_Get, but customers are limited by a CCD range and an optional
        ' extra column is chosen by intType: 2 adds the area, 3 the postal code as a number, 4 the
        ' rank. Any other value adds no extra column. The store list is still cross-joined with
        ' the customer subquery.
        Dim pstrSQL As String = ""

        pfncRet = False

        If blnItem = True Then
            pstrSQL = " SELECT  NVL(A.CD ,  0) AS TENPO"
            ' The same intType switch appears four times, in both outer selects and both
            ' subqueries. All four must stay in step, or the UNION halves end up with different
            ' column counts.
            Select Case intType
                Case 2
                    pstrSQL = pstrSQL & "       ,NVL(B.CHIKU,  0) AS CHIKU "
                Case 3
                    pstrSQL = pstrSQL & "       ,NVL(B.ZIPCD,  0)  AS ZIPCD "
                Case 4
                    pstrSQL = pstrSQL & "       ,NVL(B.RANK ,  0) AS RANK "
            End Select
            pstrSQL = pstrSQL & "       ,NVL(B.KMF,  0) AS KYAKU "
            pstrSQL = pstrSQL & "  FROM TENPO A ,"
            ' DISTINCT applies to the whole select list. A customer code whose history rows differ
            ' in the extra column therefore appears once per distinct value.
            pstrSQL = pstrSQL & " (SELECT  DISTINCT(NVL(Y.CD,   0)) AS KMF "

            Select Case intType
                Case 2
                    pstrSQL = pstrSQL & "       ,NVL(Y.CHIKU,  0) AS CHIKU "
                Case 3
                    ' Hyphens are removed and the text converted to a number, so '123-4567'
                    ' becomes 1234567, and a null becomes 0 through NVL's '0'. Any other non-digit
                    ' character makes TO_NUMBER fail the whole query.
                    pstrSQL = pstrSQL & "       ,TO_NUMBER(REPLACE(NVL(Y.ZIPCD,'0'),'-','')) AS ZIPCD "
                Case 4
                    pstrSQL = pstrSQL & "       ,NVL(Y.RANK ,  0) AS RANK "
            End Select

            pstrSQL = pstrSQL & "    FROM  KMF Y WHERE Y.KAISYA = " & mintKaisya
            pstrSQL = pstrSQL & "   AND Y.CCD BETWEEN " & lngKYAKU_S & " AND " & lngKYAKU_E
            pstrSQL = pstrSQL & ") B "

            '条件
            pstrSQL = pstrSQL & " WHERE A.KAISYA = " & mintKaisya
            ' The store range filters only TENPO table rows. Customers are not restricted to their
            ' own store, so each one is listed under every store in the range.
            pstrSQL = pstrSQL & "   AND A.CD BETWEEN " & intTENPO_S & " AND " & intTENPO_E
        End If

        If blnItem = True And blnAll = True Then
            pstrSQL = pstrSQL & "UNION ALL  "
        End If
        If blnAll = True Then
            pstrSQL = pstrSQL & " SELECT  99999             AS TENPO"
            Select Case intType
                Case 2
                    pstrSQL = pstrSQL & "       ,NVL(A.CHIKU,  0) AS CHIKU "
                Case 3
                    pstrSQL = pstrSQL & "       ,NVL(A.ZIPCD,  0) AS ZIPCD "
                Case 4
                    pstrSQL = pstrSQL & "       ,NVL(A.RANK ,  0) AS RANK "
            End Select
            pstrSQL = pstrSQL & "        ,NVL(A.KMF,   0)   AS KYAKU"
            pstrSQL = pstrSQL & " FROM "
            pstrSQL = pstrSQL & " (SELECT  DISTINCT(NVL(A.CD,   0)) AS KMF "
            Select Case intType
                Case 2
                    pstrSQL = pstrSQL & "       ,NVL(A.CHIKU,  0) AS CHIKU "
                Case 3
                    pstrSQL = pstrSQL & "       ,TO_NUMBER(REPLACE(NVL(A.ZIPCD,'0'),'-','')) AS ZIPCD "
                Case 4
                    pstrSQL = pstrSQL & "       ,NVL(A.RANK ,  0) AS RANK "
            End Select
            pstrSQL = pstrSQL & "    FROM  KMF A WHERE A.KAISYA = " & mintKaisya

            pstrSQL = pstrSQL & "   AND A.CCD BETWEEN " & lngKYAKU_S & " AND " & lngKYAKU_E
            pstrSQL = pstrSQL & ") A "
        End If

        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1,2 "

        DBTable.Clear()
        'Connectionオブジェクト作成
        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader


            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了
        FncKMF_DataTable_Get_A = pfncRet


    End Function

#End Region


    ''' <summary>
    ''' Runs a SELECT on the shared command and leaves drdMate open and positioned before the first
    ''' row. It returns True only when the reader has rows. Every caller must Close drdMate
    ''' afterwards, even after False, before the next statement runs on mcmdMate.
    ''' </summary>
    Private Function fncSQL_Read_Exec(ByVal strSQL As String) As Boolean
        '顧客ファイルからデータを抽出する。***********************************************************************************************
        'SQL実行
        '   戻り値    :TRUE  :読込データ有り
        '   引数      :strSQL as String　：　文字列   ：SELECT    SQL
        '***********************************************************************************************
        Dim pfncRet As Boolean                                'ADD 2008/11/17

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = strSQL
                'Connection設定
                .Connection = mcnnMate

            End With


            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            '読込出来た
            If drdMate.HasRows = True Then
                pfncRet = True
                ' Exit Try skips the False assignment below. The reader stays open so the caller
                ' can read it.
                Exit Try
            End If

            pfncRet = False

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            pfncRet = False
        End Try

        fncSQL_Read_Exec = pfncRet

    End Function

#Region "■■■ Metod Name    fncSQL_DataTable_EXEC                                "
    ''' <summary>
    ''' Runs a SELECT and replaces the contents of mDBTable with its rows; FncKMF_Rank_Get is its
    ''' caller in this class. It reads through a local reader, not drdMate, so the shared reader is
    ''' untouched.
    ''' </summary>
    Public Function fncSQL_DataTable_EXEC(strSQL As String) As Boolean
        '***********************************************************************************************
        'ファイルからデータを抽出する。
        'SQL実行
        '   戻り値    :TRUE  :
        '   引数      :strSQL As String　：　文字列   ：SELECT    SQL
        '***********************************************************************************************
        Dim pfncRet As Boolean
        '---------------------------------------
        Dim dr As OracleDataReader

        'Connectionオブジェクト作成

        Try

            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = strSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            dr = mcmdMate.ExecuteReader


            ' Clearing first means a table reused across calls holds only this query's rows once
            ' Load finishes.
            mDBTable.Clear()
            mDBTable.Load(dr, LoadOption.OverwriteChanges)

            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            pfncRet = False
        End Try

        'Function 終了
        fncSQL_DataTable_EXEC = pfncRet

    End Function
#End Region


    ''' <summary>
    ''' Executes one INSERT, UPDATE or DELETE in a transaction it opens itself and commits. It then
    ''' logs the action with mudtKMF(0).mlngCCD and mlngTANTO. On error it rolls back and logs the
    ''' SQL. mtrnOracle is overwritten with the new transaction, so any transaction the caller had
    ''' stored there is no longer referenced by this object.
    ''' </summary>
    Private Function fnc更新SQL実行(ByVal int処理 As Integer, ByVal strSQL As String) As Boolean
        '顧客ファイルの更新***********************************************************************************************
        'SQL実行
        '   戻り値    :TRUE  :
        '   引数      :int処理 as Integer　：　文字列   ：処理名   1:新規   2:変更   3:削除
        '              strSQL as String　：　文字列   ：INSERT,UPDATE,DELETE    SQL
        '***********************************************************************************************
        mtrnOracle = mcnnMate.BeginTransaction()

        Dim pfncRet As Boolean                    'ADD 2008/11/17

        ' Any parameters already on mcmdMate, such as the :PGMID bind set by fnc顧客_新規 or fnc顧客_変更,
        ' are kept and used by this execution.
        Try
            'CommandText設定
            With mcmdMate
                .CommandType = CommandType.Text
                'CommandText設定
                .CommandText = strSQL
                'Connection設定
                .Connection = mcnnMate

            End With


            'Transaction
            mcmdMate.Transaction = mtrnOracle


            ' クエリ実行 
            mcmdMate.ExecuteNonQuery()

            mtrnOracle.Commit()

            If int処理 = 新規 Then
                ' Format with #############0 prints the code as a plain integer with at least one
                ' digit and no separators. ####0 does the same for the staff code, so 0 prints as
                ' 0, not blank.
                mobjcommDB.psbログ出力("clsKMF,顧客ｺｰﾄﾞ:" & Format(mudtKMF(0).mlngCCD, "#############0") & " を顧客マスターに新規登録しました。 担当者:" & Format(mlngTANTO, "####0"))
            ElseIf int処理 = 変更 Then
                mobjcommDB.psbログ出力("clsKMF,顧客ｺｰﾄﾞ:" & Format(mudtKMF(0).mlngCCD, "#############0") & " を顧客マスターに変更登録しました。 担当者:" & Format(mlngTANTO, "####0"))
            ElseIf int処理 = 削除 Then
                mobjcommDB.psbログ出力("clsKMF,顧客ｺｰﾄﾞ:" & Format(mudtKMF(0).mlngCCD, "#############0") & " を顧客マスターから削除しました。   担当者:" & Format(mlngTANTO, "####0"))
            End If

            pfncRet = True

        Catch ex As Exception
            ' The rollback undoes this single statement. Nothing earlier is affected, because the
            ' transaction was opened by this method.
            mtrnOracle.Rollback()
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            pfncRet = False
        End Try

        fnc更新SQL実行 = pfncRet

    End Function

    ''' <summary>
    ''' Executes one write inside mtrnOracle without committing, leaving the commit to the caller.
    ''' On error it rolls back that transaction, which also undoes all earlier work in it, and
    ''' returns False.
    ''' </summary>
    Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
        '顧客ファイルの更新*********************


        'Connectionオブジェクト作成
        Dim pfncRet As Boolean

        Try

            With mcmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            ' mtrnOracle must be the active transaction on mcnnMate. The rank updates, the
            ' physical delete and the MEIFLG updates all rely on this method, so they all need the
            ' caller to have begun it.
            mcmdMate.Transaction = mtrnOracle

            mcmdMate.ExecuteNonQuery()

            pfncRet = True

        Catch ex As Exception
            ' After this rollback the transaction is finished. Callers that continue after a False
            ' result must begin a new one before writing again.
            mtrnOracle.Rollback()
            '■■■ 20141017 ▼▼▼　Point制
            If gblnAutoRun = True Then
                mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
            Else
                mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            End If
            '■■■ 20141017 ▲▲▲　Point制
            pfncRet = False
        End Try

        Return pfncRet

    End Function

    ''' <summary>
    ''' Replaces the command's parameters with a single :PGMID bind, set to DBNull when strPGMID is
    ''' Nothing. The SQL that follows must reference :PGMID, and callers clear Parameters afterwards
    ''' so the bind does not carry into later statements on the shared command.
    ''' </summary>
    Private Sub SubPGMIDパラメータ設定(ByVal strPGMID As String)
        'プログラムＩＤをバインド変数として設定
        mcmdMate.Parameters.Clear()
        ' The parameter name matches the :PGMID placeholder in the insert, change and MEIFLG
        ' statements.
        Dim prm As New OracleParameter("PGMID", OracleType.VarChar)
        If strPGMID Is Nothing Then
            prm.Value = DBNull.Value
        Else
            prm.Value = strPGMID
        End If
        mcmdMate.Parameters.Add(prm)
    End Sub

#Region "■■■ Metod Name    fncSQL_お誕生日ﾘｽﾄ                                "
    ''' <summary>
    ''' Lists customers in the store and area ranges whose birth month equals intTymd, with the area
    ''' name from SNAME and a constant 0 KINGAKU column. Deleted rows are not excluded.
    ''' </summary>
    Public Function fncSQL_お誕生日ﾘｽﾄ(ByVal intTenpo_S As Integer, _
                                        ByVal intTenpo_E As Integer, _
                                        ByVal intChiku_S As Integer, _
                                        ByVal intChiku_E As Integer, _
                                        ByVal intTymd As Integer, _
                                        ByRef DBTable As DataTable) As Boolean
        '***********************************************************************************************
        'fncSQL_お誕生日ﾘｽﾄ
        '   戻り値    :
        '   引数      :
        '***********************************************************************************************

        Dim pfncRet As Boolean = False                              '戻り値
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = " SELECT"
        pstrSQL = pstrSQL & " NVL(A.CD,0)      AS KYAKU  , "            '数値　　：
        pstrSQL = pstrSQL & " NVL(A.NM,' ')    AS NM, "                 '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR1,' ') AS ADDR1,     "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR2,' ') AS ADDR2,     "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR3,' ') AS ADDR3,     "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.TEL,' ')   AS TEL,      "           '文字列　：
        pstrSQL = pstrSQL & " NVL(A.TENPO,0)   AS TENPO,  "            '数値　　：
        pstrSQL = pstrSQL & " NVL(A.CHIKU,0)   AS CHIKU_CD, "          '数値　　：
        pstrSQL = pstrSQL & " NVL(B.NM, ' ')      AS CHIKU_NM, "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.TYMD,0)    AS TYMD,     "          '数値　　：
        pstrSQL = pstrSQL & " NVL(A.UDATE,0)   AS UDATE,    "          '数値　　：
        ' KINGAKU is a constant zero column so the consumer's table has the column even though no
        ' amount is computed here.
        pstrSQL = pstrSQL & " 0                AS KINGAKU   "          '数値　　：
        '条件
        pstrSQL = pstrSQL & " FROM KMF A , SNAME B,"
        pstrSQL = pstrSQL & " (SELECT NVL(CCD,0)   AS CCD   "
        pstrSQL = pstrSQL & "    FROM KMF "
        pstrSQL = pstrSQL & "   WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "     AND TENPO BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        pstrSQL = pstrSQL & "     AND CHIKU BETWEEN " & intChiku_S & " AND " & intChiku_E
        ' SUBSTR converts TYMD to text. For an eight-digit yyyyMMdd value, characters 5 and 6 are
        ' the month, which is compared numerically with intTymd, so 12 matches '12' and 1 matches
        ' '01'.
        pstrSQL = pstrSQL & "     AND SUBSTR(TYMD,5,2) = " & intTymd & ") C "
        pstrSQL = pstrSQL & "   WHERE A.KAISYA =" & mintKaisya
        pstrSQL = pstrSQL & "     AND A.TENPO  BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        pstrSQL = pstrSQL & "     AND A.CHIKU  BETWEEN " & intChiku_S & " AND " & intChiku_E
        pstrSQL = pstrSQL & "     AND SUBSTR(A.TYMD,5,2)  = " & intTymd
        ' Subquery C applies the same store, area and month filters again and is matched to A on
        ' CCD.
        pstrSQL = pstrSQL & "     AND C.CCD    = A.CCD "
        ' (+) marks SNAME as the optional side of an outer join. A row of B with MAIN 90 and SUB
        ' equal to the area code supplies the name, and customers without such a row still appear
        ' with CHIKU_NM ' '.
        pstrSQL = pstrSQL & "     AND A.KAISYA = B.kaisya(+)  "
        pstrSQL = pstrSQL & "     AND 90       = B.MAIN(+) "
        pstrSQL = pstrSQL & "     AND A.chiku  = B.SUB(+) "

        DBTable.Clear()
        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then
            drdMate.Close()
        End If

        'Function 終了
        fncSQL_お誕生日ﾘｽﾄ = pfncRet

    End Function

#End Region
#Region "■■■ Metod Name    fncSQL_休眠ﾘｽﾄ                                "
    ''' <summary>
    ''' Lists customers in the store and area ranges whose UDATE is on or before intUdate, with the
    ''' area name from SNAME where MAIN is 90. A missing area name comes back as NVL's 0. Deleted
    ''' rows are not excluded.
    ''' </summary>
    Public Function fncSQL_休眠ﾘｽﾄ(ByVal intTenpo_S As Integer, _
                                        ByVal intTenpo_E As Integer, _
                                        ByVal intChiku_S As Integer, _
                                        ByVal intChiku_E As Integer, _
                                        ByVal intUdate As Integer, _
                                        ByRef DBTable As DataTable) As Boolean
        '***********************************************************************************************
        'fncSQL_休眠ﾘｽﾄ
        '   戻り値    :
        '   引数      :
        '***********************************************************************************************

        Dim pfncRet As Boolean = False                              '戻り値
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = " SELECT"
        pstrSQL = pstrSQL & " NVL(A.CD,0)      AS KYAKU_CD, "          '数値　　：
        pstrSQL = pstrSQL & " NVL(A.NM,' ')    AS KYAKU_NM, "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR1,' ') AS ADDR1,     "              '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR2,' ') AS ADDR2,     "              '文字列　：
        pstrSQL = pstrSQL & " NVL(A.ADDR3,' ') AS ADDR3,     "              '文字列　：
        pstrSQL = pstrSQL & " NVL(A.TEL,' ')   AS TEL,      "              '文字列　：
        pstrSQL = pstrSQL & " NVL(A.TENPO,0)   AS K_TENPO,  "            '数値　　：
        pstrSQL = pstrSQL & " NVL(A.CHIKU,0)   AS CHIKU_CD, "            '数値　　：
        pstrSQL = pstrSQL & " NVL(B.NM,0)      AS CHIKU_NM, "          '文字列　：
        pstrSQL = pstrSQL & " NVL(A.RANK,0)    AS RANK,     "          '数値　　：
        pstrSQL = pstrSQL & " NVL(A.UDATE,0)   AS UDATE     "          '数値　　：
        '条件
        pstrSQL = pstrSQL & " FROM KMF A , SNAME B,"
        pstrSQL = pstrSQL & " (SELECT NVL(CCD,0)   AS CCD,  "
        pstrSQL = pstrSQL & "         NVL(UDATE,0) AS UDATE "
        pstrSQL = pstrSQL & "    FROM KMF "
        pstrSQL = pstrSQL & "   WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "     AND TENPO BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        pstrSQL = pstrSQL & "     AND CHIKU BETWEEN " & intChiku_S & " AND " & intChiku_E
        ' UDATE holds the last sale date, so this keeps customers whose latest sale falls on or
        ' before the cut-off.
        pstrSQL = pstrSQL & "     AND UDATE <= " & intUdate & ") C "
        pstrSQL = pstrSQL & "   WHERE A.KAISYA =" & mintKaisya
        pstrSQL = pstrSQL & "     AND A.TENPO  BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        pstrSQL = pstrSQL & "     AND A.CHIKU  BETWEEN " & intChiku_S & " AND " & intChiku_E

        pstrSQL = pstrSQL & "     AND A.CCD    = C.CCD "
        ' Matching on both CCD and UDATE ties each outer row to the subquery row with the same
        ' history code.
        pstrSQL = pstrSQL & "     AND A.UDATE  = C.UDATE "
        pstrSQL = pstrSQL & "     AND A.KAISYA = B.kaisya(+)  "
        pstrSQL = pstrSQL & "     AND 90       = B.MAIN(+) "
        pstrSQL = pstrSQL & "     AND A.chiku  = B.SUB(+) "

        DBTable.Clear()
        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)


            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try
        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了
        fncSQL_休眠ﾘｽﾄ = pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    Fnc取引日付_Syori                        "
    '***********************************************************************************************
    '顧客マスター取引日付更新
    '   引数１   :取引区分
    '   引数２   :更新日付(00000000の形式)
    '   引数３   :終日時間
    '   引数４   :会社コード
    '   引数５   :顧客コード
    '   戻り値   :True=成功   False=失敗
    '***********************************************************************************************
    Public Function Fnc取引日付_Syori(ByVal intDKubn As Integer, _
                                     ByVal intDate As Integer, _
                                     ByVal intUTime As Integer, _
                                     ByVal int会社 As Integer, _
                                     ByVal lngKYAKU As Long, _
                                     ByVal lngCCD As Long, _
                                     ByVal intPoint As Integer, _
                                     ByVal intPointNoR As Integer, _
                                     ByVal intSysDate As Integer, _
                                     ByVal intSysTime As Integer, _
                                     ByVal intYUKODATE As Integer _
                                     ) As Boolean
        ' Advances a customer's transaction dates on the row (int会社, lngCCD) inside the caller's
        ' transaction. intDKubn 0 moves UDATE forward; 28 updates point date, time, balance and
        ' expiry. Updates only move forward, because the WHERE clause requires the stored value to
        ' be older than the new one.
        Dim pstrSQL As String

        pstrSQL = "UPDATE KMF SET "

        Select Case intDKubn

            Case 0
                ' Case 0 writes UDATE. Together with AND UDATE < intDate below, an older or equal
                ' date changes no row and the method still returns True.
                pstrSQL = pstrSQL & String.Format("UDATE={0}", intDate)

            Case 28
                Dim pblnPoint顧客 As Boolean                    '[V5改造]

                ' Point fields are written only for a point customer as judged by IsPointCustomer.
                ' That check reads inside the open transaction, so it sees the caller's
                ' uncommitted changes.
                pblnPoint顧客 = IsPointCustomer(int会社, lngCCD, intDate)

                'ポイント顧客である場合
                If pblnPoint顧客 = True Then

                    pstrSQL = pstrSQL & String.Format("PDATE={0},PTIME={1}", intDate, intUTime)

                    'ポイント日時計算のあり変更の場合
                    If intSysTime >= 0 Then
                        ' A negative intSysTime leaves POINT and POINTNOR alone; only the point
                        ' date and time are stamped.
                        pstrSQL = pstrSQL & String.Format(",POINT={0},POINTNOR={1}", intPoint, intPointNoR)
                    End If     '点計算がある場合

                End If

                '有効期限更新ある場合
                If 0 < intYUKODATE Then
                    ' The comma is added only when PDATE and PTIME were written before it. A
                    ' non-point customer with an expiry update therefore gets SET YUKODATE=... as
                    ' the first assignment.
                    pstrSQL = pstrSQL & String.Format(If(pblnPoint顧客, ",", "") & "YUKODATE={0}", intYUKODATE)
                End If

                'ポイント顧客でなく、有効期限更新がない場合は処理を終了
                If pblnPoint顧客 = False And intYUKODATE <= 0 Then
                    ' There is nothing to write for this row, so the method returns True without
                    ' touching it.
                    Return True
                End If

        End Select

        ' Each SET list built above ends without a trailing comma, so this common tail starts with
        ' one. Only cases 0 and 28 supply a first assignment.
        pstrSQL = pstrSQL & String.Format(",HENDATE={0},KOSDATE={1}", intSysDate, intSysDate)
        ' A negative time is stored as its absolute value, so -143000 becomes KOSTIME 143000. The
        ' sign only serves as the no-point-balance signal.
        If 0 > intSysTime Then
            pstrSQL = pstrSQL & String.Format(",KOSTIME={0}", 0 - intSysTime)
        Else
            pstrSQL = pstrSQL & String.Format(",KOSTIME={0}", intSysTime)
        End If


        ' The row is chosen by company and history code only; lngKYAKU plays no part in the
        ' statement.
        pstrSQL = pstrSQL & String.Format(" WHERE KAISYA={0} AND CCD={1}", int会社, lngCCD)


        Select Case intDKubn

            Case 0
                pstrSQL = pstrSQL & String.Format(" AND UDATE<{0}", intDate)

            Case 28
                ' Date and time are combined into one comparable number, date × 1000000 + time. A
                ' time of 93000 puts 093000 in the last six digits, so a later time on the same
                ' day, or any later date, compares larger. An eight-digit date times 1000000 is
                ' about 2×10^13, so the 1000000L literal keeps the product in Long.
                pstrSQL = pstrSQL & String.Format(" AND PDATE*1000000+PTIME<{0}", intDate * 1000000L + intUTime)
        End Select

        ' The write joins mtrnOracle and does not commit, so the caller commits after its whole
        ' batch.
        Fnc取引日付_Syori = FncSql_write_Exec取引更新(pstrSQL)

    End Function

    Private Function IsPointCustomer(ByVal int会社 As Integer, _
                                     ByVal lngCCD As Long, _
                                     ByVal intDate As Integer _
                                     ) As Boolean
        ' Decides whether point fields may be written. It returns False when MEIFLG is nonzero, or
        ' when YUKODATE is set and earlier than intDate. Otherwise it returns True, including when
        ' no live row is found.
        Dim pstrSQL As String
        Dim MyResult As Boolean = True
        Dim intYUKODATE As Integer

        pstrSQL = String.Format("SELECT NVL(MEIFLG,0) AS MEIFLG,NVL(YUKODATE,0) AS YUKODATE FROM KMF " & _
                                "WHERE KAISYA={0} AND CCD={1} AND DELDATE=0", int会社, lngCCD)
        ' Reads inside mtrnOracle (blnInsideTrans True), so it sees changes the caller has made
        ' but not yet committed.
        If fncSQL_Read(pstrSQL, True) = True Then

            With drdMate
                If .Read = True Then

                    If CInt(.Item(0)) <> 0 Then
                        MyResult = False
                    Else
                        intYUKODATE = CInt(.Item(1))

                        ' A YUKODATE of 0 means no expiry check. An expiry equal to intDate still
                        ' counts as valid, because the test is strictly less than.
                        If intYUKODATE > 0 Then
                            If intYUKODATE < intDate Then
                                '有効期限切れ
                                MyResult = False
                            End If
                        End If
                    End If
                End If


            End With

        End If
        ' fncSQL_Read leaves the reader open for this method, so it is closed here before the
        ' caller's UPDATE runs on the same command.
        drdMate.Close()
        Return MyResult
    End Function

    ''' <summary>
    ''' Variant of fncSQL_Read_Exec that can attach the command to mtrnOracle before executing. It
    ''' leaves drdMate open for the caller to read and close. Once set, the Transaction stays on
    ''' mcmdMate for later statements.
    ''' </summary>
    Private Function fncSQL_Read(ByVal strSQL As String, Optional ByVal blnInsideTrans As Boolean = False) As Boolean
        '顧客ファイルからデータを抽出する。
        'SQL実行
        '   戻り値    :TRUE  :読込データ有り
        '   引数      :strSQL as String　：　文字列   ：SELECT    SQL
        '***********************************************************************************************

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = strSQL
                'Connection設定
                .Connection = mcnnMate

                'Update Start 2011/02/03
                If blnInsideTrans = True Then
                    .Transaction = mtrnOracle
                End If
                'Update End 2011/02/03

            End With


            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            '読込出来た
            If drdMate.HasRows = True Then
                ' True only when rows exist. The caller still has to call Read to reach the first
                ' one.
                fncSQL_Read = True
            Else
                fncSQL_Read = False
            End If

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Ten-argument form: it loads keys and stamp values into a freshly cleared mudtKMF(0) and
    ''' hands off to Fnc取引更新. It does not consult IsPointCustomer. Instead, a negative intSysTime
    ''' blocks the POINT write through mblnPoint更新禁止.
    ''' </summary>
    Public Function Fnc取引日付_Syori(ByVal intDKubn As Integer, _
                                     ByVal intDate As Integer, _
                                     ByVal intUTime As Integer, _
                                     ByVal int会社 As Integer, _
                                     ByVal lngKYAKU As Long, _
                                     ByVal lngCCD As Long, _
                                     ByVal intPoint As Integer, _
                                     ByVal intSysDate As Integer, _
                                     ByVal intSysTime As Integer, _
                                     Optional ByVal intYUKODATE As Integer = 0 _
                                     ) As Boolean
        '***********************************************************************************************
        '顧客マスター取引日付更新
        '   引数１   :取引区分
        '   引数２   :更新日付(00000000の形式)
        '   引数３   :終日時間
        '   引数４   :会社コード
        '   引数５   :顧客コード
        '   戻り値   :True=成功   False=失敗
        '***********************************************************************************************
        Dim pfncRet As Boolean = True
        ' Clearing first wipes any customer record the caller had in mudtKMF(0). Afterwards only
        ' the keys and stamps set below are meaningful.
        sub顧客_Clear_All()

        Dim cnt As Integer = 0
        mudtKMF(cnt).mintKAISYA = int会社
        mudtKMF(cnt).mlngCD = lngKYAKU
        mudtKMF(cnt).mlngCCD = lngCCD
        mudtKMF(cnt).mintHENDATE = intSysDate
        mudtKMF(cnt).mintKOSDATE = intSysDate
        If intSysTime < 0 Then
            mudtKMF(cnt).mintKOSTIME = intSysTime * -1
            ' The flag is stored on the object and overwritten on every call, so it always
            ' reflects the latest call's time argument.
            mblnPoint更新禁止 = True    '[V5改造]
        Else
            mudtKMF(cnt).mintKOSTIME = intSysTime
            mblnPoint更新禁止 = False    '[V5改造]
        End If
        pfncRet = Fnc取引更新(intDKubn, intDate, intUTime, intPoint, intYUKODATE)

        Return pfncRet

    End Function

    Private Function Fnc取引更新(ByVal intDKubn As Integer, _
                                ByVal intDate As Integer, _
                                ByVal intUTime As Integer, _
                                ByVal intPOINT As Integer, _
                                Optional ByVal intYUKODATE As Integer = 0 _
                                ) As Boolean
        '***********************************************************************************************
        '顧客マスター取引更新
        '   引数１   :取引区分
        '   引数２   :更新日付
        '   引数３   :時間
        '   引数４   :ポイント
        '   引数５   :有効期限
        '   戻り値   :True=成功   False=失敗
        '***********************************************************************************************

        Dim pfncRet As Boolean = True
        ' Combined date-time key for the forward-only guard, computed as date × 1000000 + time.
        ' The Long literal keeps the multiplication out of Integer range, as in the
        ' eleven-argument form.
        Dim plng比較日時 As Long = intDate * 1000000L + intUTime                '比較用日付時刻
        Dim pstrSQL As String
        Dim I As Integer = 0


        pstrSQL = ""
        pstrSQL = pstrSQL & " UPDATE  KMF  SET "
        Select Case intDKubn
            Case 0 '売上
                pstrSQL = pstrSQL & "  UDATE = " & intDate
            Case 28 'ポイント更新
                pstrSQL = pstrSQL & "  PDATE = " & intDate
                pstrSQL = pstrSQL & " ,PTIME = " & intUTime
                ' POINT is written only when the caller's time argument was not negative. PDATE
                ' and PTIME are always written in case 28.
                If Me.mblnPoint更新禁止 = False Then        '[V5改造]
                    pstrSQL = pstrSQL & " ,POINT = " & intPOINT
                End If
                ' An expiry of 0 or less means no change, so the stored YUKODATE is kept.
                If 0 < intYUKODATE Then
                    pstrSQL = pstrSQL & " ,YUKODATE = " & intYUKODATE    'Add 20150522
                End If

        End Select

        pstrSQL = pstrSQL & " ,HENDATE = " & mudtKMF(I).mintHENDATE
        pstrSQL = pstrSQL & " ,KOSDATE = " & mudtKMF(I).mintKOSDATE
        pstrSQL = pstrSQL & " ,KOSTIME = " & mudtKMF(I).mintKOSTIME

        pstrSQL = pstrSQL & "  WHERE "
        pstrSQL = pstrSQL & "        KAISYA = " & mudtKMF(I).mintKAISYA
        pstrSQL = pstrSQL & "    AND CD     = " & mudtKMF(I).mlngCD
        ' Unlike the eleven-argument form, the row must also match CD. A CCD paired with the wrong
        ' customer code updates no row and still returns True.
        pstrSQL = pstrSQL & "    AND CCD    = " & mudtKMF(I).mlngCCD
        Select Case intDKubn
            Case 0 '売上
                pstrSQL = pstrSQL & " AND UDATE < " & intDate
            Case 28 'ポイント更新
                pstrSQL = pstrSQL & " AND PDATE * 1000000 + PTIME < " & plng比較日時
        End Select

        pfncRet = FncSql_write_Exec取引更新(pstrSQL)

        Fnc取引更新 = pfncRet
    End Function

    ''' <summary>
    ''' Executes the date update in mtrnOracle without committing. On error it rolls back that
    ''' transaction and logs through psbログ出力ERR regardless of gblnAutoRun.
    ''' </summary>
    Private Function FncSql_write_Exec取引更新(ByVal strSQL As String) As Boolean
        '顧客更新
        Dim pfncRet As Boolean

        Try

            With mcmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            'Mod 2010/06/25
            mcmdMate.Transaction = mtrnOracle

            mcmdMate.ExecuteNonQuery()

            pfncRet = True

        Catch ex As Exception
            ' After this rollback the caller's whole transaction is gone, including any earlier
            ' statements it contained.
            mtrnOracle.Rollback()
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return False
        End Try

        Return pfncRet


    End Function


#End Region

#Region "■■■ Metod Name    Fnc顧客売掛範囲取得                "
    '***********************************************************************************************
    '顧客マスターより、売掛得意先と締日を取得
    '   引数１    :DataTable 戻り値
    '***********************************************************************************************
    Public Function Fnc顧客売掛範囲取得(ByRef dtbTable As DataTable, _
                                       ByVal lngKMF_S As Long, _
                                       ByVal lngKMF_E As Long, _
                                       ByVal intTKubn_S As Integer, _
                                       ByVal intTKubn_E As Integer _
                                       ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        ' Lists billing customers with their closing days for customer codes in a range and
        ' KYAKUKUBN in a range, among rows with KAKFLG 0. A row with a billing parent (UOYACD
        ' nonzero) is grouped under that parent; otherwise it is grouped under its own code.
        Dim pstrSQL As String = ""

        pstrSQL = " SELECT  "
        ' DECODE picks the grouping key: UOYACD 0 gives CD, and any other value gives UOYACD. For
        ' example, codes 101 and 102 with UOYACD 100 plus code 100 with UOYACD 0 all yield TOKUI
        ' 100 and become one row.
        pstrSQL = pstrSQL & "        DECODE(NVL(A.UOYACD,0) ,0, NVL(A.CD,0),NVL(A.UOYACD,0)) AS TOKUI  "
        ' Each closing day is the largest value among the grouped rows, taken per column. SIME1
        ' and SIME2 of one output row can therefore come from different customers or history rows.
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME1 ,   0)) AS SIME1  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME2 ,   0)) AS SIME2  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME3 ,   0)) AS SIME3  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME4 ,   0)) AS SIME4  "
        pstrSQL = pstrSQL & "  FROM  KMF A "
        '条件
        pstrSQL = pstrSQL & " WHERE  A.KAISYA = " & mintKaisya
        ' The CD range filters member rows, not the TOKUI key. A parent outside the range can
        ' still appear through a child inside it.
        pstrSQL = pstrSQL & "   AND  A.CD        BETWEEN " & lngKMF_S & " AND " & lngKMF_E
        pstrSQL = pstrSQL & "   AND  A.KYAKUKUBN BETWEEN " & intTKubn_S & " AND " & intTKubn_E
        pstrSQL = pstrSQL & "   AND  A.KAKFLG = 0 "
        'SQL文 Add Start 2009/02/06
        'グルーピング
        pstrSQL = pstrSQL & " GROUP BY DECODE(NVL(A.UOYACD,0) ,0, NVL(A.CD,0),NVL(A.UOYACD,0)) "
        'SQL文 Add End 2009/02/06
        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1 "

        dtbTable.Clear()

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            dtbTable.Clear()
            dtbTable.Load(drdMate, LoadOption.OverwriteChanges)

            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        Fnc顧客売掛範囲取得 = pfncRet

    End Function
    ''' <summary>
    ''' CCD variant: the range applies to the history code instead of the customer code. Grouping,
    ''' filters and output columns are the same as in Fnc顧客売掛範囲取得.
    ''' </summary>
    Public Function Fnc顧客売掛範囲取得_CCD(ByRef dtbTable As DataTable, _
                                       ByVal lngKMF_S As Long, _
                                       ByVal lngKMF_E As Long, _
                                       ByVal intTKubn_S As Integer, _
                                       ByVal intTKubn_E As Integer _
                                       ) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        Dim pstrSQL As String = ""

        pstrSQL = " SELECT  "
        pstrSQL = pstrSQL & "        DECODE(NVL(A.UOYACD,0) ,0, NVL(A.CD,0),NVL(A.UOYACD,0)) AS TOKUI  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME1 ,   0)) AS SIME1  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME2 ,   0)) AS SIME2  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME3 ,   0)) AS SIME3  "
        pstrSQL = pstrSQL & "       ,MAX(NVL(A.SIME4 ,   0)) AS SIME4  "
        pstrSQL = pstrSQL & "  FROM  KMF A "
        '条件
        pstrSQL = pstrSQL & " WHERE  A.KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "   AND  A.CCD        BETWEEN " & lngKMF_S & " AND " & lngKMF_E
        pstrSQL = pstrSQL & "   AND  A.KYAKUKUBN BETWEEN " & intTKubn_S & " AND " & intTKubn_E
        pstrSQL = pstrSQL & "   AND  A.KAKFLG = 0 "
        'SQL文 Add Start 2009/02/06
        'グルーピング
        pstrSQL = pstrSQL & " GROUP BY DECODE(NVL(A.UOYACD,0) ,0, NVL(A.CD,0),NVL(A.UOYACD,0)) "
        'SQL文 Add End 2009/02/06
        '並び順
        pstrSQL = pstrSQL & " ORDER BY 1 "

        dtbTable.Clear()

        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            dtbTable.Clear()
            dtbTable.Load(drdMate, LoadOption.OverwriteChanges)

            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        'Function 終了

        Fnc顧客売掛範囲取得_CCD = pfncRet

    End Function
#End Region

#Region "■■■ Metod Name    fnc顧客_変更                    "
    '***********************************************************************************************
    '顧客マスター変更
    '***********************************************************************************************
    Public Function fnc顧客_変更() As Boolean

        ' Updates the history row mudtKMF(0).mintKAISYA/mlngCCD, writing only the columns whose
        ' mbln有効 flag is True. The change stamps, TNMTNO and PGMID are always written. The flags
        ' are not reset here, so the caller sets and clears them. The statement runs and commits
        ' in its own transaction through fnc更新SQL実行.
        Dim pfncRet As Boolean                              '戻り値
        Dim stst As String = Nothing
        Dim intcnt As Integer

        'ADD Start 2011/02/18
        gblnLidea = FncIsLideaOption()
        'ADD End 2011/02/18

        Call mobjcommDB.pfcGetSysdate()
        intcnt = 0
        'SQL文作成
        stst = Nothing
        stst = stst & "UPDATE KMF SET "
        ' mintSYSDATE and mintSYSDATE_Time are read right after pfcGetSysdate is called. Both
        ' change-date columns receive the same date.
        stst = stst & "  HENDATE = " & mobjcommDB.mintSYSDATE
        stst = stst & " ,KOSDATE = " & mobjcommDB.mintSYSDATE
        stst = stst & " ,KOSTIME = " & mobjcommDB.mintSYSDATE_Time
        ' Each optional column starts with a comma. That works because the fixed stamps always
        ' open the SET list.
        If mbln有効(KMFID.顧客コード) = True Then
            ' CD can be changed through this path while CCD remains the key, so a history row can
            ' be moved to another customer code.
            stst = stst & " ,CD        = " & mudtKMF(intcnt).mlngCD
        End If

        If mbln有効(KMFID.漢字名) = True Then
            ' Doubling single quotes keeps text valid inside the literal; a value like A'B is
            ' written as 'A''B'.
            stst = stst & " ,NM        = '" & Replace(mudtKMF(intcnt).mstrNM, "'", "''") & "'"
        End If

        If mbln有効(KMFID.仮名名) = True Then
            stst = stst & " ,KANA      = '" & Replace(mudtKMF(intcnt).mstrKANA, "'", "''") & "'"
        End If

        If mbln有効(KMFID.電話番号) = True Then
            stst = stst & " ,TEL       = '" & Replace(mudtKMF(intcnt).mstrTEL, "'", "''") & "'"
        End If

        If mbln有効(KMFID.ＦＡＸ番号) = True Then
            stst = stst & " ,FAX       = '" & Replace(mudtKMF(intcnt).mstrFAX, "'", "''") & "'"
        End If

        If mbln有効(KMFID.携帯番号) = True Then
            stst = stst & " ,KEITAI    = '" & Replace(mudtKMF(intcnt).mstrKEITAI, "'", "''") & "'"
        End If

        If mbln有効(KMFID.メール) = True Then
            stst = stst & " ,MAIL      = '" & Replace(mudtKMF(intcnt).mstrMAIL, "'", "''") & "'"
        End If

        If mbln有効(KMFID.メール１) = True Then
            stst = stst & " ,MAIL1     = '" & Replace(mudtKMF(intcnt).mstrMAIL1, "'", "''") & "'"
        End If

        If mbln有効(KMFID.郵便番号) = True Then
            stst = stst & " ,ZIPCD     = '" & Replace(mudtKMF(intcnt).mstrZIPCD, "'", "''") & "'"
        End If

        If mbln有効(KMFID.住所１) = True Then
            stst = stst & " ,ADDR1     = '" & Replace(mudtKMF(intcnt).mstrADDR1, "'", "''") & "'"
        End If

        If mbln有効(KMFID.住所２) = True Then
            stst = stst & " ,ADDR2     = '" & Replace(mudtKMF(intcnt).mstrADDR2, "'", "''") & "'"
        End If

        If mbln有効(KMFID.住所３) = True Then
            stst = stst & " ,ADDR3     = '" & Replace(mudtKMF(intcnt).mstrADDR3, "'", "''") & "'"
        End If

        If mbln有効(KMFID.親番号) = True Then
            stst = stst & " ,OYACD     = " & mudtKMF(intcnt).mlngOYACD
        End If

        If mbln有効(KMFID.加入店舗) = True Then
            stst = stst & " ,TENPO     = " & mudtKMF(intcnt).mintTENPO
        End If

        If mbln有効(KMFID.担当者) = True Then
            stst = stst & " ,TANTO     = " & mudtKMF(intcnt).mintTANTO
        End If

        If mbln有効(KMFID.入会日) = True Then
            stst = stst & " ,NYUKAI    = " & mudtKMF(intcnt).mintNYUKAI
        End If

        If mbln有効(KMFID.紹介者) = True Then
            stst = stst & " ,SYOKAISYA = " & mudtKMF(intcnt).mlngSYOKAISYA
        End If

        If mbln有効(KMFID.集計フラグ) = True Then
            stst = stst & " ,MEIFLG    = " & mudtKMF(intcnt).mintMEIFLG
        End If

        If mbln有効(KMFID.ＤＭフラグ) = True Then
            stst = stst & " ,DMFLG     = " & mudtKMF(intcnt).mintDMFLG
        End If

        If mbln有効(KMFID.メールフラグ) = True Then
            stst = stst & " ,MAILFLG   = " & mudtKMF(intcnt).mintMAILFLG
        End If

        If mbln有効(KMFID.売価区分) = True Then
            stst = stst & " ,BKKUBN    = " & mudtKMF(intcnt).mintBKKUBN
        End If

        If mbln有効(KMFID.誕生日) = True Then
            stst = stst & " ,TYMD      = " & mudtKMF(intcnt).mintTYMD
        End If

        If mbln有効(KMFID.職業) = True Then
            stst = stst & " ,SYKGYO      = " & mudtKMF(intcnt).mintSYKGYO
        End If

        If mbln有効(KMFID.性別) = True Then
            stst = stst & " ,SEX       = " & mudtKMF(intcnt).mintSEX
        End If

        If mbln有効(KMFID.結婚) = True Then
            stst = stst & " ,MARR      = " & mudtKMF(intcnt).mintMARR
        End If

        If mbln有効(KMFID.地区) = True Then
            stst = stst & " ,CHIKU     = " & mudtKMF(intcnt).mintCHIKU
        End If

        If mbln有効(KMFID.ランク) = True Then
            stst = stst & " ,RANK      = " & mudtKMF(intcnt).mintRANK
        End If

        If mbln有効(KMFID.自由区分１) = True Then
            stst = stst & " ,SKUBN1    = " & mudtKMF(intcnt).mintSKUBN1
        End If

        If mbln有効(KMFID.自由区分２) = True Then
            stst = stst & " ,SKUBN2    = " & mudtKMF(intcnt).mintSKUBN2
        End If

        If mbln有効(KMFID.自由区分３) = True Then
            stst = stst & " ,SKUBN3    = " & mudtKMF(intcnt).mintSKUBN3
        End If

        If mbln有効(KMFID.自由区分４) = True Then
            stst = stst & " ,SKUBN4    = " & mudtKMF(intcnt).mintSKUBN4
        End If

        If mbln有効(KMFID.自由区分５) = True Then
            stst = stst & " ,SKUBN5    = " & mudtKMF(intcnt).mintSKUBN5
        End If

        If mbln有効(KMFID.自由区分６) = True Then
            stst = stst & " ,SKUBN6    = " & mudtKMF(intcnt).mintSKUBN6
        End If

        If mbln有効(KMFID.売掛フラグ) = True Then
            stst = stst & " ,KAKFLG    = " & mudtKMF(intcnt).mintKAKFLG
        End If

        If mbln有効(KMFID.売掛親コード) = True Then
            stst = stst & " ,UOYACD    = " & mudtKMF(intcnt).mlngUOYACD
        End If

        If mbln有効(KMFID.限度額) = True Then
            stst = stst & " ,GENDO     = " & mudtKMF(intcnt).mdecGENDO
        End If

        If mbln有効(KMFID.締日１) = True Then
            stst = stst & " ,SIME1     = " & mudtKMF(intcnt).mintSIME1
        End If

        If mbln有効(KMFID.サイト１) = True Then
            stst = stst & " ,SITE1     = " & mudtKMF(intcnt).mintSITE1
        End If

        If mbln有効(KMFID.締日２) = True Then
            stst = stst & " ,SIME2     = " & mudtKMF(intcnt).mintSIME2
        End If

        If mbln有効(KMFID.サイト２) = True Then
            stst = stst & " ,SITE2     = " & mudtKMF(intcnt).mintSITE2
        End If

        If mbln有効(KMFID.締日３) = True Then
            stst = stst & " ,SIME3     = " & mudtKMF(intcnt).mintSIME3
        End If

        If mbln有効(KMFID.サイト３) = True Then
            stst = stst & " ,SITE3     = " & mudtKMF(intcnt).mintSITE3
        End If

        If mbln有効(KMFID.締日４) = True Then
            stst = stst & " ,SIME4     = " & mudtKMF(intcnt).mintSIME4
        End If

        If mbln有効(KMFID.サイト４) = True Then
            stst = stst & " ,SITE4     = " & mudtKMF(intcnt).mintSITE4
        End If

        If mbln有効(KMFID.得意先区分) = True Then
            stst = stst & " ,KYAKUKUBN = " & mudtKMF(intcnt).mintKYAKUKUBN
        End If

        If mbln有効(KMFID.最終売上日) = True Then
            ' UDATE is set directly here, without the forward-only guard that Fnc取引日付_Syori
            ' applies.
            stst = stst & " ,UDATE     = " & mudtKMF(intcnt).mintUDATE
        End If

        If mbln有効(KMFID.ポイント日) = True Then
            stst = stst & " ,PDATE     = " & mudtKMF(intcnt).mintPDATE
        End If

        If mbln有効(KMFID.ポイント) = True Then
            stst = stst & " ,POINT     = " & mudtKMF(intcnt).mintPOINT
        End If

        If mbln有効(KMFID.備考) = True Then
            stst = stst & " ,MEMO      = '" & Replace(mudtKMF(intcnt).mstrMEMO, "'", "''") & "'"
        End If
        'ADD START
        If mbln有効(KMFID.ポイント時間) = True Then
            stst = stst & " ,PTIME     = " & mudtKMF(intcnt).mintPTIME
        End If
        'ADD END
        If mbln有効(KMFID.削除日付) = True Then
            stst = stst & " ,DELDATE   = " & mudtKMF(intcnt).mintDELDATE
        End If
        If mbln有効(KMFID.ポイントランク) = True Then
            stst = stst & " ,PRANK      = " & mudtKMF(intcnt).mintPRANK
        End If
        'Add 20150515 
        If mbln有効(KMFID.有効期限) = True Then
            stst = stst & " ,YUKODATE   = " & mudtKMF(intcnt).mintYukoDate
        End If

        ' POINTNOR and MYCARD exist only when FncIsLideaOption found MYCARD. Their flags are
        ' ignored otherwise, even if set.
        If gblnLidea = True Then
            'Add Start 2011/03/31
            If mbln有効(KMFID.預りポイント) = True Then
                stst = stst & ",POINTNOR=" & mudtKMF(intcnt).mintPointNoR
            End If
            If mbln有効(KMFID.ご利用カード) = True Then
                stst = stst & ",MYCARD=" & mudtKMF(intcnt).mintMyCard
            End If
            'Add End 2011/03/31
        End If
        'Add Start 2011/04/06
        If UBound(mbln有効) > 60 Then

            ' The KARUTE flags live at indexes 61 to 72, above the other enum values. The bound
            ' check just above keeps a smaller flag array from being indexed past its end.
            If mbln有効(KMFID.KARUTE1) = True Then
                stst = stst & " ,KARUTE1     = '" & Replace(mudtKMF(intcnt).mstrKARUTE1, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE2) = True Then
                stst = stst & " ,KARUTE2     = '" & Replace(mudtKMF(intcnt).mstrKARUTE2, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE3) = True Then
                stst = stst & " ,KARUTE3     = '" & Replace(mudtKMF(intcnt).mstrKARUTE3, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE4) = True Then
                stst = stst & " ,KARUTE4     = '" & Replace(mudtKMF(intcnt).mstrKARUTE4, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE5) = True Then
                stst = stst & " ,KARUTE5     = '" & Replace(mudtKMF(intcnt).mstrKARUTE5, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE6) = True Then
                stst = stst & " ,KARUTE6     = '" & Replace(mudtKMF(intcnt).mstrKARUTE6, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE7) = True Then
                stst = stst & " ,KARUTE7     = '" & Replace(mudtKMF(intcnt).mstrKARUTE7, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE8) = True Then
                stst = stst & " ,KARUTE8     = '" & Replace(mudtKMF(intcnt).mstrKARUTE8, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE9) = True Then
                stst = stst & " ,KARUTE9     = '" & Replace(mudtKMF(intcnt).mstrKARUTE9, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE10) = True Then
                stst = stst & " ,KARUTE10    = '" & Replace(mudtKMF(intcnt).mstrKARUTE10, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE11) = True Then
                stst = stst & " ,KARUTE11    = '" & Replace(mudtKMF(intcnt).mstrKARUTE11, "'", "''") & "'"
            End If

            If mbln有効(KMFID.KARUTE12) = True Then
                stst = stst & " ,KARUTE12    = '" & Replace(mudtKMF(intcnt).mstrKARUTE12, "'", "''") & "'"
            End If
        End If
        'Add End 2011/04/06

        stst = stst & " ,TNMTNO    = " & mudtKMF(intcnt).mintTNMTNO
        ' PGMID is bound as :PGMID rather than concatenated. SubPGMIDパラメータ設定 supplies the value
        ' just before execution.
        stst = stst & " ,PGMID     = :PGMID"

        ' The row is keyed by company and history code. TNMTNO above is always overwritten with
        ' the struct's value, so the caller must set it.
        stst = stst & "  WHERE KAISYA = " & mudtKMF(intcnt).mintKAISYA
        stst = stst & "    AND CCD    = " & mudtKMF(intcnt).mlngCCD

        'SQL実行
        SubPGMIDパラメータ設定(mudtKMF(intcnt).mstrPGMID.Trim)
        ' The Finally clears the bind so the shared command does not carry :PGMID into the next,
        ' parameterless statement, even if the update throws.
        Try
            pfncRet = fnc更新SQL実行(変更, stst)
        Finally
            mcmdMate.Parameters.Clear()
        End Try

        fnc顧客_変更 = pfncRet


    End Function


#End Region

#Region "■■■ Metod Name    fncSQL_年齢別売上報告書                "
    '***********************************************************************************************
    '年齢別報告表
    '   戻り値    :誕生日
    '***********************************************************************************************
    Public Function fncSQL_年齢別売上報告書(ByVal intTenpo As Integer, _
                                            ByVal lngKyaku As Long, _
                                            ByVal intDate_S As Integer, _
                                            ByVal intDate_E As Integer) As Integer


        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Returns the birth date (TYMD) of the earliest history row (lowest CCD) of customer
        ' lngKyaku at store intTenpo, provided that row joined by intDate_E and was not deleted
        ' before intDate_S. Otherwise it returns 0.
        Dim pintTYMD As Integer      '誕生日
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = " SELECT NVL(A.TYMD,0) "                         '数値　　：　
        pstrSQL = pstrSQL & "   FROM KMF A ,"
        ' MIN is taken over all rows of the code at the store before the date tests. If the
        ' earliest row fails those tests, the result is 0 even when a later row would pass.
        pstrSQL = pstrSQL & " (SELECT MIN(CCD) AS CCD "
        pstrSQL = pstrSQL & "   FROM KMF "
        pstrSQL = pstrSQL & "  WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "    AND TENPO  = " & intTenpo
        pstrSQL = pstrSQL & "    AND CD     = " & lngKyaku & " ) B "
        pstrSQL = pstrSQL & "  WHERE A.KAISYA  = " & mintKaisya
        pstrSQL = pstrSQL & "    AND A.TENPO   = " & intTenpo
        pstrSQL = pstrSQL & "    AND A.CCD     = B.CCD"
        pstrSQL = pstrSQL & "    AND A.NYUKAI <= " & intDate_E
        ' A row deleted on or after intDate_S still counts, since it existed at the start of the
        ' period.
        pstrSQL = pstrSQL & "    AND ( A.DELDATE = 0 OR A.DELDATE >= " & intDate_S & " ) "

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    pintTYMD = CInt(.Item(0))                         '数値　　：　
                End If

            End With
        Else
            pintTYMD = 0
        End If


        drdMate.Close()


        'Function 終了

        fncSQL_年齢別売上報告書 = pintTYMD

    End Function

    Public Function fncSQL_年齢別売上報告書_New(ByVal intTenpo As Integer, _
                                                ByVal lngKyaku As Long, _
                                                ByVal intDate_S As Integer, _
                                                ByVal intDate_E As Integer) As Integer


        '--------------------------------------------------
        Dim pfncRet As Boolean                              '戻り値
        ' Variant with no store restriction: the earliest history row of the code across all
        ' stores is tested and its TYMD returned.
        Dim pintTYMD As Integer      '誕生日
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = " SELECT NVL(A.TYMD,0) "                         '数値　　：　
        pstrSQL = pstrSQL & "   FROM KMF A ,"
        pstrSQL = pstrSQL & " (SELECT MIN(CCD) AS CCD "
        pstrSQL = pstrSQL & "   FROM KMF "
        pstrSQL = pstrSQL & "  WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "    AND CD     = " & lngKyaku & " ) B "
        pstrSQL = pstrSQL & "  WHERE A.KAISYA  = " & mintKaisya
        pstrSQL = pstrSQL & "    AND A.CCD     = B.CCD"
        pstrSQL = pstrSQL & "    AND A.NYUKAI <= " & intDate_E
        pstrSQL = pstrSQL & "    AND ( A.DELDATE = 0 OR A.DELDATE >= " & intDate_S & " ) "

        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    pintTYMD = CInt(.Item(0))                         '数値　　：　
                End If

            End With
        Else
            pintTYMD = 0
        End If


        drdMate.Close()


        'Function 終了

        fncSQL_年齢別売上報告書_New = pintTYMD

    End Function


#End Region

#Region "■■■ Metod Name    Fnc店別月別顧客取得                "
    '***********************************************************************************************
    '説明：店舗範囲・期間内に在籍する顧客を取得する。
    '***********************************************************************************************
    Public Function Fnc店別月別顧客取得(ByRef dtbTable As DataTable, _
                                  ByVal intStenpo As Integer, _
                                  ByVal intEtenpo As Integer, _
                                  ByVal intSDate As Integer, _
                                  ByVal intEDate As Integer) As Boolean
        '--------------------------------------------------
        Dim pfncRet As Boolean = True                           '戻り値
        ' Returns store, customer code, birth date and area for each customer present in the store
        ' range during the period. Among rows that joined by intEDate and were not deleted before
        ' intSDate, the lowest CCD of each code is chosen and that row is returned.
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = ""
        pstrSQL = pstrSQL & " SELECT NVL(A.TENPO,0) AS TENPO " & vbNewLine
        pstrSQL = pstrSQL & "       ,NVL(A.CD   ,0) AS KYAKU " & vbNewLine
        pstrSQL = pstrSQL & "       ,NVL(A.TYMD ,0) AS TYMD " & vbNewLine
        pstrSQL = pstrSQL & "       ,NVL(A.CHIKU,0) AS CHIKU " & vbNewLine
        pstrSQL = pstrSQL & "   FROM KMF A ," & vbNewLine
        pstrSQL = pstrSQL & " (SELECT MIN(NVL(Z.CCD, 0)) AS CCD " & vbNewLine
        pstrSQL = pstrSQL & "   FROM KMF Z " & vbNewLine
        pstrSQL = pstrSQL & "  WHERE Z.KAISYA = " & mintKaisya & vbNewLine
        pstrSQL = pstrSQL & "    AND Z.NYUKAI <= " & intEDate & vbNewLine
        pstrSQL = pstrSQL & "    AND Z.TENPO BETWEEN " & intStenpo & " AND " & intEtenpo & vbNewLine
        pstrSQL = pstrSQL & "    AND ( Z.DELDATE = 0 OR Z.DELDATE >= " & intSDate & " )" & vbNewLine
        ' GROUP BY CD gives one minimum per customer code. The outer query takes that row's own
        ' TENPO, which lies in the store range because the filter was applied before MIN.
        pstrSQL = pstrSQL & "    GROUP BY CD  ) B " & vbNewLine
        pstrSQL = pstrSQL & "  WHERE A.KAISYA  = " & mintKaisya & vbNewLine
        ' The outer query joins only on CCD. The date and store tests are not repeated there,
        ' since the chosen CCD already satisfied them.
        pstrSQL = pstrSQL & "    AND A.CCD     = B.CCD" & vbNewLine


        dtbTable.Clear()
        'Connectionオブジェクト作成

        Try
            'CommandText設定
            With mcmdMate
                'CommandText設定
                .CommandText = pstrSQL
                'Connection設定
                .Connection = mcnnMate

            End With

            ' クエリ実行 
            drdMate = mcmdMate.ExecuteReader

            dtbTable.Clear()
            dtbTable.Load(drdMate, LoadOption.OverwriteChanges)

            pfncRet = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, pstrSQL, Nothing)
            pfncRet = False
        End Try

        If drdMate.IsClosed = False Then drdMate.Close()

        Fnc店別月別顧客取得 = pfncRet

    End Function

#End Region
    Public Function fnc顧客_新規() As Boolean

        ' Inserts mudtKMF(0) as a new KMF row and commits in its own transaction. SETDATE and
        ' KOSDATE take today's date from mobjcommDB and HENDATE is 0. The struct's own values for
        ' these stamps are ignored.
        Dim pfncRet As Boolean                              '戻り値
        Dim stst As String = Nothing

        'ADD Start 2011/02/18
        gblnLidea = FncIsLideaOption()
        'ADD End 2011/02/18

        Call mobjcommDB.pfcGetSysdate()

        Dim intCnt As Integer = 0
        'SQL文作成
        stst = "INSERT INTO KMF("
        stst = stst & "  KAISYA"
        stst = stst & " ,CD"
        stst = stst & " ,CCD"
        stst = stst & " ,NM"
        stst = stst & " ,KANA"
        stst = stst & " ,TEL"
        stst = stst & " ,KEITAI"
        stst = stst & " ,FAX"
        stst = stst & " ,MAIL"
        stst = stst & " ,MAIL1"
        stst = stst & " ,ZIPCD"
        stst = stst & " ,ADDR1"
        stst = stst & " ,ADDR2"
        stst = stst & " ,ADDR3"
        stst = stst & " ,OYACD"
        stst = stst & " ,TENPO"
        stst = stst & " ,TANTO"
        stst = stst & " ,SYOKAISYA"
        stst = stst & " ,NYUKAI"
        stst = stst & " ,SEX"
        stst = stst & " ,MARR"
        stst = stst & " ,TYMD"
        stst = stst & " ,SYKGYO"
        stst = stst & " ,CHIKU"
        stst = stst & " ,RANK"
        stst = stst & " ,SKUBN1"
        stst = stst & " ,SKUBN2"
        stst = stst & " ,SKUBN3"
        stst = stst & " ,SKUBN4"
        stst = stst & " ,SKUBN5"
        stst = stst & " ,SKUBN6"
        stst = stst & " ,MEIFLG"
        stst = stst & " ,DMFLG"
        stst = stst & " ,MAILFLG"
        stst = stst & " ,BKKUBN"
        stst = stst & " ,KAKFLG"
        stst = stst & " ,UOYACD"
        stst = stst & " ,GENDO"
        stst = stst & " ,SIME1"
        stst = stst & " ,SITE1"
        stst = stst & " ,SIME2"
        stst = stst & " ,SITE2"
        stst = stst & " ,SIME3"
        stst = stst & " ,SITE3"
        stst = stst & " ,SIME4"
        stst = stst & " ,SITE4"
        stst = stst & " ,KYAKUKUBN"
        stst = stst & " ,UDATE"
        stst = stst & " ,PDATE"
        stst = stst & " ,POINT"
        stst = stst & " ,MEMO"
        stst = stst & " ,SETDATE"
        stst = stst & " ,HENDATE"
        stst = stst & " ,KOSDATE"
        stst = stst & " ,KOSTIME"
        stst = stst & " ,TNMTNO"
        stst = stst & " ,PGMID"
        stst = stst & " ,PTIME"
        stst = stst & " ,DELDATE"
        stst = stst & " ,PRANK"
        ' The column list and the VALUES list are built separately and paired by position, so the
        ' gblnLidea branch must appear at the same point in both.
        stst = stst & " ,YUKODATE"
        'Add Start 2011/03/30
        If gblnLidea = True Then
            stst = stst & ",POINTNOR"
            stst = stst & ",MYCARD"
        End If

        'Add End 2011/03/30
        'Add Start 2011/04/06
        stst = stst & " ,KARUTE1 "
        stst = stst & " ,KARUTE2 "
        stst = stst & " ,KARUTE3 "
        stst = stst & " ,KARUTE4 "
        stst = stst & " ,KARUTE5 "
        stst = stst & " ,KARUTE6 "
        stst = stst & " ,KARUTE7 "
        stst = stst & " ,KARUTE8 "
        stst = stst & " ,KARUTE9 "
        stst = stst & " ,KARUTE10 "
        stst = stst & " ,KARUTE11 "
        stst = stst & " ,KARUTE12 "
        'Add End 2011/04/06

        stst = stst & ") VALUES("
        stst = stst & mudtKMF(intCnt).mintKAISYA
        stst = stst & "," & mudtKMF(intCnt).mlngCD
        stst = stst & "," & mudtKMF(intCnt).mlngCCD
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrNM, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKANA, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrTEL, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKEITAI, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrFAX, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrMAIL, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrMAIL1, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrZIPCD, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrADDR1, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrADDR2, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrADDR3, "'", "''") & "'"
        stst = stst & "," & mudtKMF(intCnt).mlngOYACD
        stst = stst & "," & mudtKMF(intCnt).mintTENPO
        stst = stst & "," & mudtKMF(intCnt).mintTANTO
        stst = stst & "," & mudtKMF(intCnt).mlngSYOKAISYA
        stst = stst & "," & mudtKMF(intCnt).mintNYUKAI
        stst = stst & "," & mudtKMF(intCnt).mintSEX
        stst = stst & "," & mudtKMF(intCnt).mintMARR
        stst = stst & "," & mudtKMF(intCnt).mintTYMD
        stst = stst & "," & mudtKMF(intCnt).mintSYKGYO
        stst = stst & "," & mudtKMF(intCnt).mintCHIKU
        stst = stst & "," & mudtKMF(intCnt).mintRANK
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN1
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN2
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN3
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN4
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN5
        stst = stst & "," & mudtKMF(intCnt).mintSKUBN6
        stst = stst & "," & mudtKMF(intCnt).mintMEIFLG
        stst = stst & "," & mudtKMF(intCnt).mintDMFLG
        stst = stst & "," & mudtKMF(intCnt).mintMAILFLG
        stst = stst & "," & mudtKMF(intCnt).mintBKKUBN
        stst = stst & "," & mudtKMF(intCnt).mintKAKFLG
        stst = stst & "," & mudtKMF(intCnt).mlngUOYACD
        stst = stst & "," & mudtKMF(intCnt).mdecGENDO
        stst = stst & "," & mudtKMF(intCnt).mintSIME1
        stst = stst & "," & mudtKMF(intCnt).mintSITE1
        stst = stst & "," & mudtKMF(intCnt).mintSIME2
        stst = stst & "," & mudtKMF(intCnt).mintSITE2
        stst = stst & "," & mudtKMF(intCnt).mintSIME3
        stst = stst & "," & mudtKMF(intCnt).mintSITE3
        stst = stst & "," & mudtKMF(intCnt).mintSIME4
        stst = stst & "," & mudtKMF(intCnt).mintSITE4
        stst = stst & "," & mudtKMF(intCnt).mintKYAKUKUBN
        stst = stst & "," & mudtKMF(intCnt).mintUDATE
        stst = stst & "," & mudtKMF(intCnt).mintPDATE
        stst = stst & "," & mudtKMF(intCnt).mintPOINT
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrMEMO, "'", "''") & "'"
        stst = stst & "," & mobjcommDB.mintSYSDATE
        ' HENDATE starts at 0 for a new row. fnc顧客_変更 sets it on the first change.
        stst = stst & "," & 0
        stst = stst & "," & mobjcommDB.mintSYSDATE
        stst = stst & "," & mobjcommDB.mintSYSDATE_Time
        stst = stst & "," & mudtKMF(intCnt).mintTNMTNO
        ' :PGMID is bound by SubPGMIDパラメータ設定 just before execution, from mudtKMF(0).mstrPGMID
        ' trimmed.
        stst = stst & ",:PGMID"
        stst = stst & "," & mudtKMF(intCnt).mintPTIME
        stst = stst & "," & mudtKMF(intCnt).mintDELDATE
        stst = stst & "," & mudtKMF(intCnt).mintPRANK
        ' The expiry comes from the struct as given. 0 leaves the row with no expiry, which
        ' IsPointCustomer treats as never expired.
        stst = stst & "," & mudtKMF(intCnt).mintYukoDate
        'ADD 2011/03/25
        If gblnLidea = True Then
            stst = stst & "," & mudtKMF(intCnt).mintPointNoR
            stst = stst & "," & mudtKMF(intCnt).mintMyCard
        End If
        'Add Start 2011/04/06
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE1, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE2, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE3, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE4, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE5, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE6, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE7, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE8, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE9, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE10, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE11, "'", "''") & "'"
        stst = stst & ",'" & Replace(mudtKMF(intCnt).mstrKARUTE12, "'", "''") & "'"
        'Add End 2011/04/06
        stst = stst & ")"

        'SQL実行
        SubPGMIDパラメータ設定(mudtKMF(intCnt).mstrPGMID.Trim)
        ' The Finally removes the bind even when the insert throws, so the next statement on
        ' mcmdMate starts without parameters.
        Try
            pfncRet = fnc更新SQL実行(新規, stst)
        Finally
            mcmdMate.Parameters.Clear()
        End Try

        fnc顧客_新規 = pfncRet


    End Function

#Region "■■■ Metod Name    Fnc締日のチェック                                "
    ''' <summary>
    ''' Returns which closing-day slot (1 to 4) of the current customer equals int締日; the first
    ''' match wins, and 0 means no match. It reloads mudtKMF(0) with fnc顧客_get first and ignores
    ''' that result, so a failed load compares against whatever mudtKMF(0) already held. With SIME1
    ''' = 20 and SIME2 = 31, int締日 31 gives 2 and 15 gives 0.
    ''' </summary>
    Public Function Fnc締日のチェック(ByVal int締日 As Integer) As Integer
        Dim intRet As Integer = 0
        Dim intCnt As Integer
        Dim intCTEMP As Integer
        Call fnc顧客_get()
        intCnt = 0

        ' mintSime_date(1 to 4) receives the four values as a side effect; index 0 is not used. An
        ' empty slot holding 0 will match an int締日 of 0.
        mintSime_date(1) = mudtKMF(intCnt).mintSIME1
        mintSime_date(2) = mudtKMF(intCnt).mintSIME2
        mintSime_date(3) = mudtKMF(intCnt).mintSIME3
        mintSime_date(4) = mudtKMF(intCnt).mintSIME4
        For intCTEMP = 1 To 4
            Select Case intCTEMP
                Case 1
                    If mudtKMF(intCnt).mintSIME1 = int締日 Then
                        intRet = intCTEMP : Exit For
                    End If
                Case 2
                    If mudtKMF(intCnt).mintSIME2 = int締日 Then
                        intRet = intCTEMP : Exit For
                    End If
                Case 3
                    If mudtKMF(intCnt).mintSIME3 = int締日 Then
                        intRet = intCTEMP : Exit For
                    End If
                Case 4
                    If mudtKMF(intCnt).mintSIME4 = int締日 Then
                        intRet = intCTEMP : Exit For
                    End If
            End Select
        Next

        Return intRet

    End Function

#End Region

#Region "■■■ Name    FncUpdateMeiflgByKikaTr    "

    ''' <summary>
    ''' 机下商品データのMEIFLGを更新します。
    ''' </summary>
    ''' <param name="intDate">システム日付</param>
    ''' <param name="strPGMID">プログラムID</param>
    ''' <returns>更新に成功すればTrue、それ以外はFalse</returns>
    ''' <remarks></remarks>
    Public Function FncUpdateMeiflgByKikaTr(ByVal intDate As Integer, _
                                             ByVal strPGMID As String) As Boolean
        ' Sets MEIFLG to 1 on live KMF rows whose CCD appears as CODE in KIKATR for a KIKAMF entry
        ' that, within its company and store, has the earliest ENDDATE still after intDate. The
        ' stamps come from the database server clock, and the statement runs in the caller's
        ' transaction.
        Dim pfncRet As Boolean
        Dim pstrSQL As String

        Dim sb As New System.Text.StringBuilder()

        sb.Append("UPDATE ")
        sb.Append("    KMF k ")
        sb.Append("SET ")
        sb.Append("    MEIFLG=1,  ")
        sb.Append("    HENDATE=to_char(sysdate, 'YYYYMMDD'),  ")
        sb.Append("    KOSDATE=to_char(sysdate, 'YYYYMMDD'),  ")
        sb.Append("    KOSTIME=to_char(sysdate, 'HH24MISS'),  ")
        sb.Append("    PGMID=:PGMID  ")
        'KMF.CCD+机下TR.CODEで有効な目録台帳を取得する
        sb.Append("WHERE EXISTS ( ")
        sb.Append("    SELECT ")
        sb.Append("        1 ")
        sb.Append("    FROM ")
        sb.Append("        KIKATR kt, ")
        sb.Append("        (SELECT ")
        sb.Append("                a.KAISYA, ")
        sb.Append("                a.TENPO, ")
        sb.Append("                a.CD ")
        sb.Append("            FROM ")
        sb.Append("                (SELECT ")
        sb.Append("                        KAISYA, ")
        sb.Append("                        TENPO, ")
        sb.Append("                        CD, ")
        sb.Append("                        ENDDATE, ")
        ' The analytic MIN over (KAISYA, TENPO) finds, per store, the nearest ENDDATE after
        ' intDate. Several KIKAMF entries sharing that ENDDATE all qualify.
        sb.Append("                        MIN(ENDDATE) OVER(PARTITION BY KAISYA,TENPO) AS MIN_ENDDATE ")
        sb.Append("                    FROM ")
        sb.Append("                        KIKAMF ")
        sb.Append("                    WHERE ")
        sb.Append("                        KAISYA={0} ")
        sb.Append("                    AND ENDDATE > {1} ")
        sb.Append("                ) a ")
        sb.Append("            WHERE ")
        sb.Append("                a.ENDDATE=a.MIN_ENDDATE ")
        sb.Append("        ) km ")
        sb.Append("    WHERE ")
        sb.Append("        kt.KAISYA=km.KAISYA ")
        sb.Append("    AND kt.TENPO=km.TENPO ")
        sb.Append("    AND kt.CD=km.CD ")
        sb.Append("    AND k.KAISYA=kt.KAISYA ")
        ' The correlated conditions tie each KMF row being updated to ledger entries of its own
        ' company whose CODE equals its history code.
        sb.Append("    AND k.CCD=kt.CODE ")
        sb.Append("    ) ")
        sb.Append("AND DELDATE=0 ")

        ' String.Format fills {0} with the company and {1} with the date, so the SQL text must
        ' contain no other braces.
        pstrSQL = String.Format(sb.ToString(), mintKaisya, intDate)

        ' The bind is set after the text is final, and the Finally below removes it so the shared
        ' command is left without parameters.
        SubPGMIDパラメータ設定(strPGMID)
        Try
            pfncRet = FncSQL_write_Exec_No(pstrSQL)
        Finally
            mcmdMate.Parameters.Clear()
        End Try

        Return pfncRet

    End Function

#End Region
#Region "■■■ Name    FncUpdateMeiflgAllClear    "

    ''' <summary>
    ''' 机下商品データのMEIFLGを更新します。
    ''' </summary>
    ''' <param name="strPGMID">プログラムID</param>
    ''' <returns>更新に成功すればTrue、それ以外はFalse</returns>
    ''' <remarks></remarks>
    Public Function FncUpdateMeiflgAllClear(ByVal strPGMID As String) As Boolean
        ' Resets MEIFLG from 1 to 0 on every live KMF row of the company in the caller's
        ' transaction, stamping server-side dates and the given PGMID. Rows already at 0 are not
        ' touched, so their stamps stay as they were.
        Dim pfncRet As Boolean
        Dim pstrSQL As String

        '424集計フラグを全削除する
        Dim sb As New System.Text.StringBuilder()

        sb.Append("UPDATE ")
        sb.Append("    KMF ")
        sb.Append("SET ")
        sb.Append("    MEIFLG=0, ")
        sb.Append("    HENDATE=to_char(sysdate, 'YYYYMMDD'), ")
        sb.Append("    KOSDATE=to_char(sysdate, 'YYYYMMDD'), ")
        sb.Append("    KOSTIME=to_char(sysdate, 'HH24MISS'), ")
        sb.Append("    PGMID=:PGMID ")
        sb.Append("WHERE ")
        sb.Append("    KAISYA={0} ")
        ' Limiting the update to MEIFLG = 1 keeps the change stamps of unaffected rows unchanged.
        sb.Append("AND MEIFLG=1 ")
        sb.Append("AND DELDATE=0 ")

        pstrSQL = String.Format(sb.ToString(), mintKaisya)

        SubPGMIDパラメータ設定(strPGMID)
        Try
            pfncRet = FncSQL_write_Exec_No(pstrSQL)
        Finally
            mcmdMate.Parameters.Clear()
        End Try

        Return pfncRet

    End Function

#End Region

#Region "■■■ Metod Name    Fnc登録顧客数                                "

    Public Function Fnc登録顧客数(ByVal intDate_S As Integer, _
                                      ByVal intDate_E As Integer, _
                                      ByVal intChiku_S As Integer, _
                                      ByVal intChiku_E As Integer) As Integer
        ' Counts customer codes with any row in the area range that joined by intDate_E and was
        ' not deleted before intDate_S. The inner GROUP BY yields one row per code, so the outer
        ' COUNT(*) counts codes, not history rows.
        Dim pfncRet As Boolean                                  '戻り値

        Dim intSUU As Integer
        '--------------------------------------------------
        Dim pstrSQL As String = ""                          'SQL作成域

        ' COUNT always returns exactly one row. The 0 from the Else branch therefore arises only
        ' when the query fails.
        pstrSQL = " SELECT COUNT(*) FROM ( "
        pstrSQL = pstrSQL & "   SELECT MIN(CD)  FROM KMF "
        pstrSQL = pstrSQL & "    WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "      AND CHIKU BETWEEN " & intChiku_S & " AND " & intChiku_E
        pstrSQL = pstrSQL & "      AND NYUKAI <= " & intDate_E
        pstrSQL = pstrSQL & "      AND ( DELDATE = 0 OR DELDATE >= " & intDate_S & " )"
        pstrSQL = pstrSQL & "    GROUP BY CD "
        pstrSQL = pstrSQL & "                      ) "


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    intSUU = CInt(.Item(0))                         '数値　　：　
                End If

            End With
        Else
            intSUU = 0

        End If


        drdMate.Close()


        'Function 終了

        Fnc登録顧客数 = intSUU

    End Function

#End Region

#Region "■■■ Metod Name    Fnc有効顧客数                                "
    Public Function Fnc有効顧客数(ByVal intDate_S As Integer, _
                                      ByVal intDate_E As Integer, _
                                      ByVal intChiku_S As Integer, _
                                      ByVal intChiku_E As Integer) As Integer

        ' Counts customer codes in the area range with a sale on or after intDate_S and not
        ' deleted before intDate_E. The date roles differ from Fnc登録顧客数: here the start bounds
        ' UDATE and the end bounds DELDATE.
        Dim intSUU As Integer
        Dim pfncRet As Boolean                                  '戻り値
        '--------------------------------------------------
        Dim pstrSQL As String = ""                          'SQL作成域

        pstrSQL = " SELECT COUNT(*) FROM ( "
        pstrSQL = pstrSQL & "   SELECT MIN(CD)  FROM KMF "
        pstrSQL = pstrSQL & "    WHERE KAISYA = " & mintKaisya
        pstrSQL = pstrSQL & "      AND CHIKU BETWEEN " & intChiku_S & " AND " & intChiku_E
        ' UDATE is compared per history row, so a customer counts if any one of its rows has a
        ' sale on or after the start date.
        pstrSQL = pstrSQL & "      AND UDATE >= " & intDate_S
        pstrSQL = pstrSQL & "      AND ( DELDATE = 0 OR DELDATE >= " & intDate_E & " )"
        pstrSQL = pstrSQL & "    GROUP BY CD "
        pstrSQL = pstrSQL & "                      ) "


        'SQL実行
        pfncRet = fncSQL_Read_Exec(pstrSQL)

        If pfncRet = True Then
            With drdMate
                '読込
                If .Read Then
                    intSUU = CInt(.Item(0))                         '数値　　：　
                End If

            End With
        Else
            intSUU = 0

        End If

        drdMate.Close()


        Fnc有効顧客数 = intSUU

    End Function

#End Region


#Region "Variables Declaration Section"

    '############################################################################
    '##  Variables Declaration Section
    '############################################################################
    Private mintStartTenpo As Integer
    ''' <summary>
    ''' Range fields behind the StartTenpo, EndTenpo, StartDate and EndDate properties. The
    ''' constructor sets them, and only the two count queries read them.
    ''' </summary>
    Private mintEndTenpo As Integer
    Private mintStartDate As Integer
    Private mintEndDate As Integer

#End Region

    ''' <summary>
    ''' Current customer record. Only index 0 is used, and sub顧客_Clear_All, called from the
    ''' constructor, makes sure that element exists before any method indexes it.
    ''' </summary>
    Public mudtKMF() As Data
    ''' <summary>
    ''' Per-column change flags for fnc顧客_変更, indexed by KMFID values 1 to 72. The array holds
    ''' indexes 0 to 80, and nothing in this class clears it between updates.
    ''' </summary>
    Public mbln有効(80) As Boolean
    ''' <summary>
    ''' Staff code printed in fnc更新SQL実行's log lines; it is not written to any column.
    ''' </summary>
    Public mlngTANTO As Long
    ''' <summary>
    ''' Copy of the closing days filled by Fnc締日のチェック at indexes 1 to 4.
    ''' </summary>
    Public mintSime_date(4) As Integer

    ''' <summary>
    ''' Chooses which error-logging routine the rank queries and FncSQL_write_Exec_No call. The
    ''' other read and write paths ignore it.
    ''' </summary>
    Public gblnAutoRun As Boolean

End Class
