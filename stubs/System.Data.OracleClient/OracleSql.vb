' Stand-in for Oracle's client (System.Data.OracleClient) and the Oracle server: what Oracle's SQL
' has and SQLite lacks, as general rules on the tokens of each statement and as SQLite functions.
Imports System.Globalization
Imports Microsoft.Data.Sqlite

Friend Module OracleSql

    Private ReadOnly mstr比較演算子() As String = {"=", "<>", "<", ">", "<=", ">="}
    Private ReadOnly mstr句の終り() As String = {"GROUP", "ORDER", "HAVING", "UNION"}

    '***********************************************************************************************
    'サーバー側の関数と辞書ビューを接続に登録
    '***********************************************************************************************
    Friend Sub psbサーバー機能登録(ByVal cnn As SqliteConnection)
        ' Oracle は '' を NULL として持つ
        cnn.CreateFunction(Of Object, Object, Object)("NVL", Function(a, b) If(fncNull(a), b, a), True)
        cnn.CreateFunction(Of Object)("DECODE", Function(args As Object()) fncDecode(args), True)
        cnn.CreateFunction(Of Object, Object)("TO_NUMBER", Function(a) fncToNumber(a), True)
        cnn.CreateFunction(Of Object, String, Object)("TO_CHAR", Function(a, fmt) fncToChar(a, fmt), True)
        ' SYSDATE yields text in local time rather than an Oracle DATE, so Oracle date arithmetic
        ' such as SYSDATE + 1 does not give a date here.
        cnn.CreateFunction(Of String)("SYSDATE", Function() Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), False)
        Using cmd As SqliteCommand = cnn.CreateCommand()
            ' The view has only TABLE_NAME and COLUMN_NAME, upper-cased, for tables of the main
            ' database. Oracle's view also has DATA_TYPE and many other columns.
            cmd.CommandText = "CREATE TEMP VIEW USER_TAB_COLUMNS AS " &
                              "SELECT UPPER(m.name) AS TABLE_NAME, UPPER(p.name) AS COLUMN_NAME " &
                              "FROM main.sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function fncNull(ByVal obj As Object) As Boolean
        Return obj Is Nothing OrElse IsDBNull(obj) OrElse (TypeOf obj Is String AndAlso CStr(obj) = "")
    End Function

    ''' <summary>
    ''' DECODE(式, 検索1, 結果1, ... [, 既定値])。検索1 の型（数値か文字列）で比べ、NULL 同士は一致する。
    ''' </summary>
    Private Function fncDecode(ByVal args As Object()) As Object
        For ii As Integer = 1 To args.Length - 2 Step 2
            If fncNull(args(0)) OrElse fncNull(args(ii)) Then
                If fncNull(args(0)) AndAlso fncNull(args(ii)) Then Return args(ii + 1)
            ElseIf If(TypeOf args(1) Is String, CStr(args(0)) = CStr(args(ii)), CDec(args(0)) = CDec(args(ii))) Then
                Return args(ii + 1)
            End If
        Next
        If args.Length Mod 2 = 0 Then Return args(args.Length - 1)
        Return Nothing
    End Function

    ''' <summary>数値でない値は ORA-01722 と同じく文の失敗になる</summary>
    Private Function fncToNumber(ByVal obj As Object) As Object
        If fncNull(obj) Then Return Nothing
        ' Registered with one argument, so TO_NUMBER(x, format), which Oracle accepts, fails here.
        ' A whole value comes back as Long, otherwise as Double.
        Dim dec As Decimal = Decimal.Parse(CStr(obj), NumberStyles.Float, CultureInfo.InvariantCulture)
        If dec = Decimal.Truncate(dec) Then Return CLng(dec)
        Return CDbl(dec)
    End Function

    ''' <summary>日付の書式 YYYY MM DD HH24 MI SS</summary>
    Private Function fncToChar(ByVal obj As Object, ByVal strFormat As String) As Object
        If fncNull(obj) Then Return Nothing
        Dim strNet As String = strFormat.ToUpperInvariant().Replace("YYYY", "yyyy").Replace("DD", "dd") _
                                        .Replace("HH24", "HH").Replace("MI", "mm").Replace("SS", "ss")
        ' Every input goes through Date.Parse, so only dates are formatted. A number such as
        ' TO_CHAR(123, '999'), which Oracle formats, fails here.
        Return Date.Parse(CStr(obj), CultureInfo.InvariantCulture).ToString(strNet, CultureInfo.InvariantCulture)
    End Function

    '***********************************************************************************************
    'Oracle の SQL を SQLite の SQL に変換
    '***********************************************************************************************
    Friend Function fncSQL変換(ByVal strSQL As String) As String
        Dim lst As List(Of String) = fnc字句分解(strSQL)

        For ii As Integer = lst.Count - 1 To 0 Step -1
            ' 引数なしの SYSDATE は関数呼出し
            If fnc同語(lst(ii), "SYSDATE") AndAlso (ii + 1 = lst.Count OrElse lst(ii + 1) <> "(") Then
                lst.InsertRange(ii + 1, {"(", ")"})
            End If
            ' UPDATE 表 別名 SET の別名には AS が要る
            If fnc同語(lst(ii), "UPDATE") AndAlso ii + 3 < lst.Count AndAlso fnc名前(lst(ii + 2)) AndAlso
               Not fnc同語(lst(ii + 2), "SET") AndAlso Not fnc同語(lst(ii + 2), "AS") Then
                lst.Insert(ii + 2, "AS")
            End If
            ' 数値と比べる値は数値に変換して比べる（SUBSTR(TYMD,5,2) = 7）
            If Char.IsDigit(lst(ii)(0)) AndAlso
               ((ii > 0 AndAlso mstr比較演算子.Contains(lst(ii - 1))) OrElse
                (ii + 1 < lst.Count AndAlso mstr比較演算子.Contains(lst(ii + 1)))) Then
                lst(ii) = "CAST(" & lst(ii) & " AS NUMERIC)"
            End If
        Next

        ' Each pass moves the table of one (+) alias after the remaining FROM tables as a LEFT
        ' JOIN, so SELECT * lists that table's columns last, unlike Oracle, which keeps the FROM
        ' order.
        Do While fnc外部結合変換(lst)
        Loop

        Return String.Join(" ", lst)
    End Function

    ''' <summary>字句に分ける。数字の直後の英字は別の字句（200ORDER → 200 ORDER）。</summary>
    Private Function fnc字句分解(ByVal strSQL As String) As List(Of String)
        Dim lst As New List(Of String)
        Dim ii As Integer = 0
        Do While ii < strSQL.Length
            Dim chr As Char = strSQL(ii)
            Dim jj As Integer = ii + 1
            If Char.IsWhiteSpace(chr) Then
                ii = jj
                Continue Do
            ElseIf chr = "-"c AndAlso jj < strSQL.Length AndAlso strSQL(jj) = "-"c Then
                ' 注釈は行末まで
                ii = strSQL.IndexOf(vbLf, jj)
                If ii < 0 Then ii = strSQL.Length
                Continue Do
            ElseIf chr = "'"c Then
                jj = strSQL.IndexOf(chr, jj) + 1
                Do While jj > 0 AndAlso jj < strSQL.Length AndAlso strSQL(jj) = chr
                    jj = strSQL.IndexOf(chr, jj + 1) + 1
                Loop
                If jj = 0 Then jj = strSQL.Length
            ElseIf Char.IsDigit(chr) Then
                Do While jj < strSQL.Length AndAlso (Char.IsDigit(strSQL(jj)) OrElse strSQL(jj) = "."c)
                    jj += 1
                Loop
            ElseIf Char.IsLetter(chr) OrElse chr = "_"c OrElse chr = ":"c Then
                Do While jj < strSQL.Length AndAlso (Char.IsLetterOrDigit(strSQL(jj)) OrElse "_$#".Contains(strSQL(jj)))
                    jj += 1
                Loop
            ElseIf jj < strSQL.Length AndAlso "<>".Contains(chr) AndAlso "=>".Contains(strSQL(jj)) Then
                jj += 1
            End If
            lst.Add(strSQL.Substring(ii, jj - ii))
            ii = jj
        Loop
        Return lst
    End Function

    '***********************************************************************************************
    '外部結合 (+) を LEFT JOIN に変換（一つの別名ずつ）
    '   WHERE 別名.列(+) を含む条件を ON に移し、FROM の並びからその表を LEFT JOIN へ移す。
    '   戻り値    :True   :変換した   :False  :(+) が無い
    '***********************************************************************************************
    Private Function fnc外部結合変換(ByVal lst As List(Of String)) As Boolean
        Dim intMark As Integer = -1
        For ii As Integer = 3 To lst.Count - 3
            If lst(ii) = "(" AndAlso lst(ii + 1) = "+" AndAlso lst(ii + 2) = ")" AndAlso lst(ii - 2) = "." Then
                intMark = ii
                Exit For
            End If
        Next
        If intMark < 0 Then Return False
        Dim strAlias As String = lst(intMark - 3)

        Dim intWhere As Integer = fnc同じ深さ(lst, intMark, -1, {"WHERE"})
        Dim intFrom As Integer = fnc同じ深さ(lst, intWhere, -1, {"FROM"})
        Dim intEnd As Integer = fnc同じ深さ(lst, intWhere, 1, mstr句の終り)

        Dim lst条件 As New List(Of List(Of String))
        Dim lstON As New List(Of List(Of String))
        For Each lst1 As List(Of String) In fnc区切り(lst.GetRange(intWhere + 1, intEnd - intWhere - 1), "AND")
            Dim bln外部 As Boolean = False
            For jj As Integer = lst1.Count - 3 To 3 Step -1
                If lst1(jj) = "(" AndAlso lst1(jj + 1) = "+" AndAlso lst1(jj + 2) = ")" AndAlso fnc同語(lst1(jj - 3), strAlias) Then
                    lst1.RemoveRange(jj, 3)
                    bln外部 = True
                End If
            Next
            If bln外部 Then lstON.Add(lst1) Else lst条件.Add(lst1)
        Next
        Dim lst表 As List(Of List(Of String)) = fnc区切り(lst.GetRange(intFrom + 1, intWhere - intFrom - 1), ",")
        Dim lst外部表 As List(Of String) = lst表.First(Function(l) fnc同語(l.Last(), strAlias))
        lst表.Remove(lst外部表)

        Dim lstNew As New List(Of String)(lst.GetRange(0, intFrom + 1))
        lstNew.AddRange(fnc連結(lst表, ","))
        lstNew.Add("LEFT JOIN")
        lstNew.AddRange(lst外部表)
        lstNew.Add("ON")
        lstNew.AddRange(fnc連結(lstON, "AND"))
        If lst条件.Count > 0 Then
            lstNew.Add("WHERE")
            lstNew.AddRange(fnc連結(lst条件, "AND"))
        End If
        lstNew.AddRange(lst.GetRange(intEnd, lst.Count - intEnd))
        lst.Clear()
        lst.AddRange(lstNew)
        Return True
    End Function

    ''' <summary>intStart から intStep の向きに、同じ括弧の深さで語を探す。無ければ端。</summary>
    Private Function fnc同じ深さ(ByVal lst As List(Of String), ByVal intStart As Integer, ByVal intStep As Integer,
                             ByVal strWords() As String) As Integer
        Dim intDepth As Integer = 0
        Dim ii As Integer = intStart + intStep
        Do While ii >= 0 AndAlso ii < lst.Count
            If lst(ii) = "(" Then intDepth += intStep
            If lst(ii) = ")" Then intDepth -= intStep
            If intDepth < 0 Then Return ii
            If intDepth = 0 AndAlso strWords.Any(Function(s) fnc同語(lst(ii), s)) Then Return ii
            ii += intStep
        Loop
        Return ii
    End Function

    ''' <summary>括弧の外の区切り語で分ける</summary>
    Private Function fnc区切り(ByVal lst As List(Of String), ByVal strSep As String) As List(Of List(Of String))
        Dim lstRet As New List(Of List(Of String)) From {New List(Of String)}
        Dim intDepth As Integer = 0
        For Each str As String In lst
            If str = "(" Then intDepth += 1
            If str = ")" Then intDepth -= 1
            If intDepth = 0 AndAlso fnc同語(str, strSep) Then
                lstRet.Add(New List(Of String))
            Else
                lstRet.Last().Add(str)
            End If
        Next
        Return lstRet
    End Function

    Private Function fnc連結(ByVal lst As List(Of List(Of String)), ByVal strSep As String) As List(Of String)
        Dim lstRet As New List(Of String)
        For Each lst1 As List(Of String) In lst
            If lstRet.Count > 0 Then lstRet.Add(strSep)
            lstRet.AddRange(lst1)
        Next
        Return lstRet
    End Function

    Private Function fnc同語(ByVal str1 As String, ByVal str2 As String) As Boolean
        Return String.Equals(str1, str2, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function fnc名前(ByVal str As String) As Boolean
        Return Char.IsLetter(str(0)) OrElse str(0) = "_"c
    End Function

End Module
