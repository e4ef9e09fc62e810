' Builds and runs Oracle SQL against the EOSCD table: single-row reads, inserts, updates and
' deletes keyed by KAISYA, TENPO, SIIRE and EOSCD, plus statement text for copying and merging
' rows between TENPO values. Callers set either the public key fields or element 0 of mudtEOSCD,
' then call a builder that fills a SQL string. The fnc wrappers run that string through
' fncsql_write_Exec, which commits each statement alone; callers can instead run it with
' FncSQL_write_Exec_No inside their own transaction in mtrnOracle. Every query shares mcmdMate,
' and the single-row lookups share drdMate, closing it before they return. PrepareColumNameEoscd
' must fill the column-list fields before sub店間マージ_SQL uses them.
Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types
Imports clsCommDB

''' <summary>
''' Every method works through the public connection mcnnMate, and no method here opens it, so the
''' caller must open it first and keep it open across calls.
''' </summary>
Public Class mclsEOSCD
    'EOSCD 仕入単品マスター

    '********************************************************************************
    '*  共通変数宣言
    '********************************************************************************
    Public mcnnMate As New OracleConnection 'DBコネクション用
    ''' <summary>
    ''' fncsql_write_Exec replaces this on each call with a new transaction, while
    ''' FncSQL_write_Exec_No joins whatever transaction the caller stored here.
    ''' </summary>
    Public mtrnOracle As OracleTransaction  'DBトランザクション用
    Public mobjcommDB As New mclsCommDB     'DBクラス用

    '*  共通ワークエリア
    Private mcmdMate As New OracleCommand   'DBコマンド用
    ''' <summary>
    ''' fncSQL_Read_Exec leaves this reader open for its caller to read and then close, and the next
    ''' read overwrites the reference.
    ''' </summary>
    Private drdMate As OracleDataReader     'DBレコードセット用

    ''' <summary>
    ''' Passed as the first argument to psbログ出力ERR whenever a statement fails.
    ''' </summary>
    Private Const mstrPGMID As String = "clsEOSCD"
    ''' <summary>
    ''' Operation codes for fncsql_write_Exec that only choose which message goes to psbログ出力 after a
    ''' commit; any other value produces no message.
    ''' </summary>
    Const 新規 = 1
    Const 変更 = 2
    Const 削除 = 3

    '*  構造体の宣言
    Public Structure Data
        ''' <summary>
        ''' Holds one EOSCD row, whose fields map to the same-named columns in the INSERT, UPDATE
        ''' and DELETE builders; those builders read only element 0 of mudtEOSCD.
        ''' </summary>
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mintSIIRE As Integer
        Public mlngEOSCD As Long
        Public mlngJAN As Long
        Public mintSETDATE As Integer
        Public mintHENDATE As Integer
        Public mintKOSDATE As Integer
        Public mintKOSTIME As Integer
        Public mintTNMTNO As Integer
        ''' <summary>
        ''' Trimmed and quote-doubled before it is embedded as a SQL string literal.
        ''' </summary>
        Public mstrPGMID As String
    End Structure

    ''' <summary>
    ''' Key values used by FncEOSCD_Auto_Get, fncEoscd_Check, fncSQL_DataTable_Index_Get and the
    ''' per-JAN delete, copy and merge builders, as opposed to mudtEOSCD(0), which the single-row
    ''' methods use.
    ''' </summary>
    Public mintKaisya As Integer
    Public mintTenpo As Integer
    Public mintSiire As Integer
    Public mlngEoscd As Long
    Public mlngJAN As Long
    ''' <summary>
    ''' FncEOSCD_Auto_Get and fncEoscd_Check both clear this field, and only fncEoscd_Check fills
    ''' it, with the matched row's JAN as text.
    ''' </summary>
    Public mstrEoscd_Name As String
    ''' <summary>
    ''' The TENPO that Fnc店間コピー copies rows from, while mintTenpo is the target.
    ''' </summary>
    Public mintTenpo_S As Integer
    ''' <summary>
    ''' Filled only by fncSQL_DataTable_EXEC.
    ''' </summary>
    Public mDBTable As New DataTable
    ''' <summary>
    ''' Stays Nothing until sub仕入単品_Clear_All or the caller allocates it; every builder and
    ''' single-row read indexes element 0, which throws on an unallocated array.
    ''' </summary>
    Public mudtEOSCD() As Data
    ''' <summary>
    ''' Holds indexes 0 to 50, and this class reads only element 5, which decides whether
    ''' Sub仕入単品_変更_SQL writes JAN.
    ''' </summary>
    Public mbln有効(50) As Boolean
    ''' <summary>
    ''' Appears only in the zero-padded messages written after a commit.
    ''' </summary>
    Public mlngTANTO As Long
    'added for MERGE & Shohin Remove
    Public mstrColNmSyhSelMrg As String
    ''' <summary>
    ''' Comma-separated EOSCD column lists that PrepareColumNameEoscd builds in COLUMN_ID order and
    ''' sub店間マージ_SQL rewrites in place.
    ''' </summary>
    Public mstrColNmSyhUpdMrg As String
    Public mstrColNmSyhInsMrg As String
    Public mstrColNmSyhSeIns As String
    '-----------------
    ''' <summary>
    ''' 仕入単品マスター　最終番号　取得
    ''' </summary>
    ''' <returns></returns>
    Public Function FncEOSCD_Auto_Get() As Long

        Dim blnResults As Boolean
        FncEOSCD_Auto_Get = 0 ' **  戻り値
        Dim strSQL As String = ""             '編集されたＳＱＬ文

        blnResults = False

        ' Returns one more than the highest EOSCD for the current mintKaisya, mintTenpo and
        ' mintSiire; with EOSCD values 7 and 41 present, the query yields 42.
        strSQL = " SELECT "
        strSQL = strSQL & "  MAX(NVL(EOSCD, 0)) + 1 AS EOSNEW "
        strSQL = strSQL & " FROM EOSCD "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA = " & mintKaisya
        strSQL = strSQL & "   AND TENPO  = " & mintTenpo
        strSQL = strSQL & "   AND SIIRE  = " & mintSiire
        ' Because of GROUP BY, an empty group returns no row rather than one NULL row, so
        ' fncSQL_Read_Exec reports False and the function returns 1.
        strSQL = strSQL & " GROUP BY TENPO , SIIRE "

        mstrEoscd_Name = ""

        blnResults = fncSQL_Read_Exec(strSQL)

        If blnResults = True Then
            With drdMate
                If .Read = True Then                    'SQL READ
                    ' Option Strict Off lets the reader value convert implicitly to the Long
                    ' return value.
                    FncEOSCD_Auto_Get = drdMate("EOSNEW") '最終採番　+　１　取得
                Else
                    FncEOSCD_Auto_Get = 1   '　無し　１
                End If
            End With
        Else
            ' A failed query also yields 1, so callers cannot tell an error from an empty group.
            FncEOSCD_Auto_Get = 1   '　ERROR 無し　１
        End If

        ' Closes the reader left open by fncSQL_Read_Exec, and the null-conditional covers a
        ' reader that was never created.
        drdMate?.Close()
        Exit Function
    End Function
    ''' <summary>
    ''' Reads EOSCD's column names from USER_TAB_COLUMNS and joins them into the four comma lists
    ''' used by sub店間マージ_SQL. Returns 0 on success, -1 if either query throws, and 1 if either query
    ''' finds no columns.
    ''' </summary>
    Public Function PrepareColumNameEoscd() As Integer
        Dim strSQL As String = ""
        Dim dtb As New DataTable
        Dim dtb1 As New DataTable
        Dim i As Integer
        Dim j As Integer

        strSQL = " SELECT " & vbNewLine
        ' With columns ordered KAISYA, TENPO, SIIRE this yields C.KAISYA,C.TENPO,C.SIIRE for the
        ' MERGE source SELECT, B.KAISYA,B.TENPO,B.SIIRE for the INSERT values and
        ' KAISYA,TENPO,SIIRE for the INSERT column list, all in the same order so each value lines
        ' up with its column.
        strSQL = strSQL & " CONCAT('C.', COLUMN_NAME) AS COL_MRG_SEL" & vbNewLine
        strSQL = strSQL & ",CONCAT('B.', COLUMN_NAME) AS COL_MRG_INS" & vbNewLine
        strSQL = strSQL & ",COLUMN_NAME   AS COL_SEL_INS" & vbNewLine
        strSQL = strSQL & " FROM USER_TAB_COLUMNS " & vbNewLine
        ' USER_TAB_COLUMNS lists only tables owned by the connected user, so EOSCD must belong to
        ' the login schema for any rows to come back.
        strSQL = strSQL & " WHERE TABLE_NAME  = 'EOSCD'" & vbNewLine
        strSQL = strSQL & " ORDER BY COLUMN_ID"
        dtb.Clear()
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            drdMate = mcmdMate.ExecuteReader()
            dtb.Clear()
            dtb.Load(drdMate, LoadOption.OverwriteChanges)
        Catch ex As Exception

            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return (-1)
        Finally
        End Try

        ' Frees the shared reader before the second query reuses mcmdMate.
        If drdMate.IsClosed = False Then
            drdMate.Close()
        End If

        If 0 < dtb.Rows.Count Then
            Dim sColSelMrg(dtb.Rows.Count - 1) As String
            Dim sColSelIns(dtb.Rows.Count - 1) As String
            Dim sColInsMrg(dtb.Rows.Count - 1) As String
            For i = 0 To dtb.Rows.Count - 1
                sColSelMrg(i) = dtb.Rows(i).Item("COL_MRG_SEL").ToString()
                sColInsMrg(i) = dtb.Rows(i).Item("COL_MRG_INS").ToString()
                sColSelIns(i) = dtb.Rows(i).Item("COL_SEL_INS").ToString()
            Next
            mstrColNmSyhSelMrg = String.Join(",", sColSelMrg)
            mstrColNmSyhInsMrg = String.Join(",", sColInsMrg)
            mstrColNmSyhSeIns = String.Join(",", sColSelIns)
        Else
            Return 1
        End If

        strSQL = " SELECT " & vbNewLine
        strSQL = strSQL & " CONCAT(CONCAT('A.', COLUMN_NAME), CONCAT(' = B.', COLUMN_NAME))   AS COL_UPD" & vbNewLine
        strSQL = strSQL & " FROM  USER_TAB_COLUMNS " & vbNewLine
        strSQL = strSQL & " WHERE TABLE_NAME  = 'EOSCD'" & vbNewLine
        ' Leaves the first three columns by COLUMN_ID out of the A.col = B.col pairs; a fourth
        ' column JAN, for example, gives A.JAN = B.JAN.
        strSQL = strSQL & " AND   COLUMN_ID > 3" & vbNewLine
        strSQL = strSQL & " ORDER BY COLUMN_ID"
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            drdMate = mcmdMate.ExecuteReader()
            dtb1.Clear()
            dtb1.Load(drdMate, LoadOption.OverwriteChanges)
        Catch ex As Exception

            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return (-1)
        Finally
        End Try

        If 0 < dtb1.Rows.Count Then
            Dim sColupd(dtb1.Rows.Count - 1) As String
            For j = 0 To dtb1.Rows.Count - 1
                sColupd(j) = dtb1.Rows(j).Item("COL_UPD").ToString()
            Next
            ' Stored for sub店間マージ_SQL, which strips the SETDATE, HENDATE, DELDATE and EOSCD pairs
            ' from it.
            mstrColNmSyhUpdMrg = String.Join(",", sColupd)
        Else
            Return 1
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Builds, without running, a MERGE that inserts into TENPO mintTenpo each EOSCD row chosen by
    ''' strwhere unless a row with the same KAISYA, TENPO, JAN, SIIRE and EOSCD already exists
    ''' there. Existing matches are left as they are because the statement has only a WHEN NOT
    ''' MATCHED branch.
    ''' </summary>
    Public Sub sub店間マージ_SQL(ByRef strSQL As String, strwhere As String)
        Dim pMsys As DateTime
        ' One timestamp feeds SETDATE, KOSDATE and KOSTIME, so they agree within the statement.
        pMsys = Now
        ' Rewrites the shared field itself: with mintTenpo 12, C.TENPO becomes 12 AS TENPO, so
        ' every source row carries the target TENPO into the ON clause. A second call finds no
        ' C.TENPO left, so PrepareColumNameEoscd has to run again before building for another
        ' mintTenpo.
        mstrColNmSyhSelMrg = mstrColNmSyhSelMrg.Replace("C.TENPO", mintTenpo.ToString() & " AS TENPO ")
        mstrColNmSyhUpdMrg = mstrColNmSyhUpdMrg.Replace("A.SETDATE = B.SETDATE,", "")
        mstrColNmSyhUpdMrg = mstrColNmSyhUpdMrg.Replace("A.HENDATE = B.HENDATE,", "")
        mstrColNmSyhUpdMrg = mstrColNmSyhUpdMrg.Replace("A.DELDATE = B.DELDATE,", "")
        mstrColNmSyhUpdMrg = mstrColNmSyhUpdMrg.Replace("A.EOSCD = B.EOSCD,", "")

        ' New rows get today as a yyyyMMdd number for SETDATE and KOSDATE, HHmmss for KOSTIME, and
        ' 0 for HENDATE and DELDATE, instead of the source row's values.
        mstrColNmSyhInsMrg = mstrColNmSyhInsMrg.Replace("B.SETDATE", pMsys.ToString("yyyyMMdd"))
        mstrColNmSyhInsMrg = mstrColNmSyhInsMrg.Replace("B.HENDATE", "0")
        mstrColNmSyhInsMrg = mstrColNmSyhInsMrg.Replace("B.DELDATE", "0")
        mstrColNmSyhInsMrg = mstrColNmSyhInsMrg.Replace("B.KOSDATE", pMsys.ToString("yyyyMMdd"))
        mstrColNmSyhInsMrg = mstrColNmSyhInsMrg.Replace("B.KOSTIME", pMsys.ToString("HHmmss"))

        ' In this statement C is EOSCD and S is SYOHN, so caller filters on C for SIIRE, MAKER,
        ' BUMON and DELDATE = 0 move to S. strwhere is ByVal, so the caller's string is unchanged.
        strwhere = strwhere.Replace("C.DELDATE = 0", "S.DELDATE = 0")
        strwhere = strwhere.Replace("C.SIIRE", "S.SIIRE")
        strwhere = strwhere.Replace("C.MAKER", "S.MAKER")
        strwhere = strwhere.Replace("C.BUMON", "S.BUMON")

        strSQL = " MERGE INTO EOSCD A " & vbNewLine
        strSQL = strSQL & "  USING " & vbNewLine
        strSQL = strSQL & "    ( " & vbNewLine
        strSQL = strSQL & "      SELECT " & mstrColNmSyhSelMrg & " FROM EOSCD C "
        ' The LEFT JOIN keeps EOSCD rows with no SYOHN match unless strwhere then filters on S
        ' columns.
        strSQL = strSQL & "      LEFT JOIN SYOHN S " & vbNewLine
        strSQL = strSQL & "      ON ( C.KAISYA = S.KAISYA AND C.TENPO = S.TENPO AND C.JAN = S.CD)" & vbNewLine
        strSQL = strSQL & strwhere & vbNewLine
        strSQL = strSQL & "    ) B " & vbNewLine
        strSQL = strSQL & "  ON ( A.KAISYA = B.KAISYA AND A.TENPO = B.TENPO AND A.JAN = B.JAN AND " &
                                " A.SIIRE = B.SIIRE AND A.EOSCD = B.EOSCD " &
                                " )  " & vbNewLine
        ' With only an INSERT branch, rerunning the MERGE adds nothing for rows already copied.
        strSQL = strSQL & "  WHEN NOT MATCHED THEN " & vbNewLine
        strSQL = strSQL & "     INSERT ( " & vbNewLine
        strSQL = strSQL & "     " & mstrColNmSyhSeIns & vbNewLine
        strSQL = strSQL & "     ) " & vbNewLine
        strSQL = strSQL & "     VALUES ( " & vbNewLine
        strSQL = strSQL & "    " & mstrColNmSyhInsMrg & vbNewLine
        strSQL = strSQL & "     ) " & vbNewLine
    End Sub
    ''' <summary>
    ''' Builds a DELETE of every EOSCD row for mintKaisya and mintTenpo whose JAN appears as CD in
    ''' the SYOHN rows that strwhere selects. Here C is the SYOHN alias, the reverse of
    ''' sub店間マージ_SQL, so the caller's filter text applies unchanged.
    ''' </summary>
    Public Sub Sub仕入単品_削除_商品_MERGE_SQL(ByRef strSQL As String, strwhere As String)
        strSQL = ""
        strSQL = strSQL & "DELETE FROM EOSCD "
        strSQL = strSQL & "  WHERE "
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        strSQL = strSQL & "    AND JAN    IN ( "

        ' strwhere is appended right after the alias, so it supplies its own WHERE keyword, and
        ' empty text leaves the subquery unfiltered.
        strSQL = strSQL & " SELECT CD FROM SYOHN C " & strwhere & " ) "

    End Sub
    ''' <summary>
    ''' Builds an INSERT ... SELECT that copies every EOSCD row with JAN mlngJAN from TENPO
    ''' mintTenpo_S into TENPO mintTenpo, keeping SIIRE, EOSCD, TNMTNO and PGMID. It only sets
    ''' strSQL and always returns True.
    ''' </summary>
    Public Function Fnc店間コピー(ByRef strSQL As String) As Boolean

        Fnc店間コピー = True 'return value

        '同一店舗の仕入単品マスターをコピー
        strSQL = ""
        strSQL = strSQL & " INSERT  INTO  EOSCD  ( "
        strSQL = strSQL & "   KAISYA  "
        strSQL = strSQL & "  ,TENPO   "
        strSQL = strSQL & "  ,SIIRE   "
        strSQL = strSQL & "  ,EOSCD   "
        strSQL = strSQL & "  ,JAN     "
        strSQL = strSQL & "  ,SETDATE "
        strSQL = strSQL & "  ,HENDATE "
        strSQL = strSQL & "  ,KOSDATE "
        strSQL = strSQL & "  ,KOSTIME "
        strSQL = strSQL & "  ,TNMTNO  "
        strSQL = strSQL & "  ,PGMID "
        strSQL = strSQL & " ) "
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "   KAISYA  "
        ' The literal target TENPO replaces the source row's value.
        strSQL = strSQL & "  , " & mintTenpo
        strSQL = strSQL & "  ,SIIRE   "
        strSQL = strSQL & "  ,EOSCD   "
        strSQL = strSQL & "  ,JAN     "
        ' SETDATE and KOSDATE take today as yyyyMMdd, HENDATE takes 0 and KOSTIME takes the time
        ' as HHmmss, matching the merge builder.
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")
        strSQL = strSQL & "  ,0 "
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")
        strSQL = strSQL & "  , " & Format(Now, "HHmmss")
        strSQL = strSQL & "  ,TNMTNO  "
        strSQL = strSQL & "  ,PGMID "
        strSQL = strSQL & " FROM EOSCD "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA = " & mintKaisya
        strSQL = strSQL & "   AND TENPO  = " & mintTenpo_S
        strSQL = strSQL & "   AND JAN    = " & mlngJAN
    End Function
    ''' <summary>
    ''' Reallocates mudtEOSCD to exactly one element and zeroes it; the single-row methods need that
    ''' element to exist before its fields are set.
    ''' </summary>
    Public Sub sub仕入単品_Clear_All()
        ReDim mudtEOSCD(0)

        With mudtEOSCD(0)
            .mintKAISYA = 0
            .mintTENPO = 0
            .mintSIIRE = 0
            .mlngEOSCD = 0
            .mlngJAN = 0
            .mintSETDATE = 0
            .mintHENDATE = 0
            .mintKOSDATE = 0
            .mintKOSTIME = 0
            .mintTNMTNO = 0
            .mstrPGMID = ""
        End With
    End Sub
    ''' <summary>
    ''' Returns True when an EOSCD row exists for mintKaisya, mintTenpo, mintSiire and mlngEoscd,
    ''' and copies that row's JAN as text into mstrEoscd_Name, where a NULL JAN becomes 0.
    ''' </summary>
    Public Function fncEoscd_Check() As Boolean

        Dim strSQL As String = ""             '編集されたＳＱＬ文

        fncEoscd_Check = False

        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(JAN, 0) "
        strSQL = strSQL & " FROM EOSCD "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA = " & mintKaisya
        strSQL = strSQL & "   AND TENPO  = " & mintTenpo
        strSQL = strSQL & "   AND SIIRE  = " & mintSiire
        strSQL = strSQL & "   AND EOSCD  = " & mlngEoscd

        mstrEoscd_Name = ""

        ' False means either no row or a failed query, and both leave mstrEoscd_Name empty.
        fncEoscd_Check = fncSQL_Read_Exec(strSQL)
        If fncEoscd_Check = True Then
            With drdMate
                If .Read = True Then
                    mstrEoscd_Name = drdMate(0).ToString
                End If
            End With
        End If

        drdMate?.Close()
        Exit Function
    End Function


    ''' <summary>
    ''' 仕入単品マスター（単品）取得
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入単品_get() As Boolean

        Dim strSQL As String = ""             '編集されたＳＱＬ文

        fnc仕入単品_get = False

        ' Looks up the row keyed by element 0 of mudtEOSCD and writes its JAN back into that
        ' element, returning True only when a row was read.
        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(JAN        ,0   ) "
        strSQL = strSQL & " FROM EOSCD "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA  = " & mudtEOSCD(0).mintKAISYA
        strSQL = strSQL & "    AND TENPO  = " & mudtEOSCD(0).mintTENPO
        strSQL = strSQL & "    AND SIIRE  = " & mudtEOSCD(0).mintSIIRE
        strSQL = strSQL & "    AND EOSCD  = " & mudtEOSCD(0).mlngEOSCD

        fnc仕入単品_get = fncSQL_Read_Exec(strSQL)
        If fnc仕入単品_get = True Then
            With drdMate
                If .Read = True Then                        'SQL Read
                    ' NVL turns a NULL JAN into 0, so mlngJAN becomes 0 instead of the conversion
                    ' failing.
                    mudtEOSCD(0).mlngJAN = drdMate(0)       '単品コード
                    fnc仕入単品_get = True
                Else
                    fnc仕入単品_get = False
                End If
            End With
        End If

        drdMate?.Close()
        Exit Function
    End Function


    ''' <summary>
    ''' 仕入単品マスター（単品　＞　商品）取得
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入単品CD_get() As Boolean

        Dim strSQL As String = ""             '編集されたＳＱＬ文

        fnc仕入単品CD_get = False

        ' The reverse of fnc仕入単品_get: finds EOSCD from the KAISYA, TENPO, SIIRE and JAN in element
        ' 0.
        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(EOSCD      ,0 ) "
        strSQL = strSQL & " FROM EOSCD "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA  = " & mudtEOSCD(0).mintKAISYA
        strSQL = strSQL & "    AND TENPO  = " & mudtEOSCD(0).mintTENPO
        strSQL = strSQL & "    AND SIIRE  = " & mudtEOSCD(0).mintSIIRE
        strSQL = strSQL & "    AND JAN    = " & mudtEOSCD(0).mlngJAN

        fnc仕入単品CD_get = fncSQL_Read_Exec(strSQL)
        If fnc仕入単品CD_get = True Then
            With drdMate
                If .Read = True Then                        'SQL Read
                    ' When several rows share the JAN, only the first one the reader returns is
                    ' used, and without ORDER BY which row that is is not fixed.
                    mudtEOSCD(0).mlngEOSCD = drdMate(0)     '仕入単品コード
                    fnc仕入単品CD_get = True
                Else
                    fnc仕入単品CD_get = False
                End If
            End With
        End If

        drdMate?.Close()
        Exit Function
    End Function


    ''' <summary>
    ''' SQL READ・実行
    ''' </summary>
    ''' <param name="strSQL"></param>
    ''' <returns></returns>
    Private Function fncSQL_Read_Exec(ByVal strSQL As String) As Boolean

        ' Runs a query on the shared command and leaves the reader in drdMate open and unread,
        ' returning True only if it has at least one row; the caller must Read and Close it. An
        ' exception also returns False after passing the SQL to psbログ出力ERR, so callers see errors
        ' and empty results alike.
        Try

            '***  SQL READ実行
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            drdMate = mcmdMate.ExecuteReader()

            '*** READ CHK
            If drdMate.HasRows = True Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return False

        Finally

        End Try

    End Function
    ''' <summary>
    ''' SQL そのままデータテーブルにdata　set
    ''' </summary>
    ''' <param name="strSQL"></param>
    ''' <returns></returns>
    Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String) As Boolean
        '**  変数宣言
        Dim drdReader As OracleDataReader

        ' Loads the full result of strSQL into mDBTable through a local reader and leaves drdMate
        ' untouched.
        Try
            ''***  SQL READ実行
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            drdReader = mcmdMate.ExecuteReader()
            ' Clear runs only after ExecuteReader succeeds, so a failing query returns False with
            ' mDBTable still holding its previous rows.
            mDBTable.Clear()
            mDBTable.Load(drdReader, LoadOption.OverwriteChanges)
            fncSQL_DataTable_EXEC = True
        Catch ex As Exception

            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            fncSQL_DataTable_EXEC = False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' 仕入単品マスター　新規登録
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入単品_新規() As Boolean

        Dim strSQL As String = ""                   '編集されたＳＱＬ文

        'システム日付の取得
        mobjcommDB.pfcGetSysdate()

        'SQL Write実行
        strSQL = ""
        ' Requires mudtEOSCD(0) to hold the new row's key, JAN, TNMTNO and PGMID. pfcGetSysdate is
        ' called just above, ahead of this builder, which embeds mintSYSDATE and mintSYSDATE_Time.
        Sub仕入単品_新規_SQL(strSQL)                        ' **  新規作成

        ' 新規 tells fncsql_write_Exec which message to write after committing.
        fnc仕入単品_新規 = fncsql_write_Exec(新規, strSQL)  ' **  新規作成

        Exit Function
    End Function

    Public Sub Sub仕入単品_新規_SQL(ByRef strSQL As String)
        ' i is never assigned, so it keeps its default 0 and the INSERT always uses mudtEOSCD(0).
        Dim i As Integer                            'インデックス


        With mudtEOSCD(i)
            strSQL = ""
            strSQL = strSQL & " INSERT  INTO  EOSCD  ( "        ' **  INSERT 文
            strSQL = strSQL & "   KAISYA    "
            strSQL = strSQL & "  ,TENPO     "
            strSQL = strSQL & "  ,SIIRE     "
            strSQL = strSQL & "  ,EOSCD     "
            strSQL = strSQL & "  ,JAN       "
            strSQL = strSQL & "  ,SETDATE "
            strSQL = strSQL & "  ,HENDATE "
            strSQL = strSQL & "  ,KOSDATE "
            strSQL = strSQL & "  ,KOSTIME "
            strSQL = strSQL & "  ,TNMTNO  "
            strSQL = strSQL & "  ,PGMID "      '2011.07ADD
            strSQL = strSQL & "  )  VALUES  ( "        ' ** VALUES 
            strSQL = strSQL & "    " & .mintKAISYA    '会社コード
            strSQL = strSQL & "  , " & .mintTENPO      '店舗コード
            strSQL = strSQL & "  , " & .mintSIIRE      '仕入先
            strSQL = strSQL & "  , " & .mlngEOSCD      '仕入単品コード
            strSQL = strSQL & "  , " & .mlngJAN        'ＪＡＮコード
            ' SETDATE and KOSDATE both take mintSYSDATE and HENDATE starts at 0; numeric fields
            ' are concatenated unquoted, so each must render as a plain number.
            strSQL = strSQL & "  , " & mobjcommDB.mintSYSDATE   '更新日 設定日
            strSQL = strSQL & "  ,0 "
            strSQL = strSQL & "  , " & mobjcommDB.mintSYSDATE   'コピー日付（格納：）
            strSQL = strSQL & "  , " & mobjcommDB.mintSYSDATE_Time   'コピー時刻（格納：）
            strSQL = strSQL & "  , " & .mintTNMTNO      '担当マスター
            ' Doubling single quotes keeps a value such as O'X inside one literal, as 'O''X'.
            strSQL = strSQL & "  , '" & Replace(Trim(.mstrPGMID), "'", "''") & "'"        'プログラムID 2011.07ADD
            strSQL = strSQL & "  ) "

        End With
    End Sub

    ''' <summary>
    ''' 仕入単品マスター　変更登録
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入単品_変更() As Boolean

        Dim strSQL As String = ""                   '編集されたＳＱＬ文

        'システム日付の取得
        mobjcommDB.pfcGetSysdate()

        'SQL Write実行
        strSQL = ""
        ' As with the insert, pfcGetSysdate runs before this builder reads mintSYSDATE for HENDATE
        ' and KOSDATE and mintSYSDATE_Time for KOSTIME.
        Sub仕入単品_変更_SQL(strSQL)                        ' **  変更作成

        fnc仕入単品_変更 = fncsql_write_Exec(変更, strSQL)  ' **  変更作成

        Exit Function
    End Function

    ''' <summary>
    ''' 仕入単品マスター　変更SQL作成）
    '''               ※　KOSDATE/KOSTIMEはトリガーで対応
    ''' </summary>
    ''' <param name="strSQL"></param>
    Public Sub Sub仕入単品_変更_SQL(ByRef strSQL As String)
        ' Defaults to 0, so the UPDATE reads element 0.
        Dim i As Integer                            'インデックス

        'UPDATE文作成
        With mudtEOSCD(i)
            strSQL = ""
            strSQL = strSQL & " UPDATE  EOSCD  SET "        ' ** UPDATE文
            strSQL = strSQL & "  HENDATE = " & mobjcommDB.mintSYSDATE   '変更日
            strSQL = strSQL & " ,KOSDATE = " & mobjcommDB.mintSYSDATE   'コピー日付（格納：）
            strSQL = strSQL & " ,KOSTIME = " & mobjcommDB.mintSYSDATE_Time   'コピー時刻（格納：）
            ' JAN is rewritten only when flag 5 is set, but TNMTNO and PGMID are always
            ' overwritten, even with zero or empty values left in element 0.
            If mbln有効(5) = True Then
                strSQL = strSQL & "  ,JAN   = " & .mlngJAN
            End If
            strSQL = strSQL & " ,TNMTNO = " & .mintTNMTNO
            strSQL = strSQL & " ,PGMID  = '" & Replace(Trim(.mstrPGMID), "'", "''") & "'"

            '　WHERE文
            strSQL = strSQL & "  WHERE "
            ' Only rows matching all four key columns change, the key itself is never updated, and
            ' no match updates nothing.
            strSQL = strSQL & "        KAISYA = " & .mintKAISYA
            strSQL = strSQL & "    AND TENPO  = " & .mintTENPO
            strSQL = strSQL & "    AND SIIRE  = " & .mintSIIRE
            strSQL = strSQL & "    AND EOSCD  = " & .mlngEOSCD
        End With
    End Sub

    ''' <summary>
    ''' 仕入単品マスタ　削除
    ''' </summary>
    ''' <returns></returns>
    Public Function fnc仕入単品_削除() As Boolean
        Dim strSQL As String = ""                   '編集されたSQL文

        strSQL = ""
        ' No system date is fetched because the DELETE embeds no dates.
        Sub仕入単品_削除_SQL(strSQL)                ' ****

        fnc仕入単品_削除 = fncsql_write_Exec(削除, strSQL)

        Exit Function

    End Function

    ''' <summary>
    ''' 単品　削除
    ''' </summary>
    ''' <param name="strSQL"></param>
    Public Sub Sub仕入単品_削除_SQL(ByRef strsql As String)
        ' Uninitialized i is 0, so the DELETE key comes from mudtEOSCD(0) and removes the rows
        ' matching that KAISYA, TENPO, SIIRE and EOSCD.
        Dim i As Integer
        strsql = ""
        strsql = strsql & "DELETE FROM EOSCD "
        strsql = strsql & "  WHERE "
        strsql = strsql & "        KAISYA = " & mudtEOSCD(i).mintKAISYA
        strsql = strsql & "    AND TENPO  = " & mudtEOSCD(i).mintTENPO
        strsql = strsql & "    AND SIIRE  = " & mudtEOSCD(i).mintSIIRE
        strsql = strsql & "    AND EOSCD  = " & mudtEOSCD(i).mlngEOSCD
    End Sub

    ''' <summary>
    ''' 仕入単品マスター（商品単位）　削除
    ''' </summary>
    ''' <param name="strSQL"></param>
    Public Sub Sub仕入単品_削除_商品_SQL(ByRef strSQL As String)

        ' Uses the class fields rather than mudtEOSCD and removes every SIIRE and EOSCD row for
        ' mlngJAN within that KAISYA and TENPO.
        strSQL = ""
        strSQL = strSQL & "DELETE FROM EOSCD "
        strSQL = strSQL & "  WHERE "
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        strSQL = strSQL & "    AND JAN    = " & mlngJAN

    End Sub


    ''' <summary>
    ''' SQL WRITE・実行
    ''' </summary>
    ''' <param name="strSQL"></param>
    ''' <returns></returns>
    Private Function fncsql_write_Exec(ByVal 処理 As Integer,
                                       ByVal strSQL As String) As Boolean

        'CommandオブジェクトのTransaction属性を設定
        mtrnOracle = mcnnMate.BeginTransaction

        ' Begins a new transaction on mcnnMate in mtrnOracle, overwriting any transaction held
        ' there, then runs the single statement and commits it. BeginTransaction sits above the
        ' Try, so a failure there propagates to the caller instead of returning False.
        Try

            '***  SQL WRITE実行
            With mcmdMate
                .CommandType = CommandType.Text 'コマンドタイプ設定
                .CommandText = strSQL           'SQL文設定
                .Connection = mcnnMate          'コネクション設定
            End With

            'トランザクション生成
            mcmdMate.Transaction = mtrnOracle


            '***  SQL EXEC
            mcmdMate.ExecuteNonQuery()

            'コミット
            mtrnOracle.Commit()

            ' The messages read mudtEOSCD(0), padded with zeros: TENPO 12 prints as 00012, SIIRE
            ' 345 as 000345, EOSCD to 13 digits and mlngTANTO to 5.
            If 処理 = 新規 Then
                mobjcommDB.psbログ出力("clsEOSCD,      " _
                     & "店舗ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintTENPO, "00000") _
                     & "     仕入先ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintSIIRE, "000000") _
                     & " 仕入先単品ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mlngEOSCD, "0000000000000") _
                     & " を仕入単品マスターに新規登録しました。 " _
                     & "担当者:" & Format(mlngTANTO, "00000") _
                     )
            ElseIf 処理 = 変更 Then
                mobjcommDB.psbログ出力("clsEOSCD,      " _
                     & "店舗ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintTENPO, "00000") _
                     & "     仕入先ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintSIIRE, "000000") _
                     & " 仕入先単品ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mlngEOSCD, "0000000000000") _
                     & " を仕入単品マスターに変更登録しました。 " _
                     & "担当者:" & Format(mlngTANTO, "00000") _
                     )
            ElseIf 処理 = 削除 Then
                mobjcommDB.psbログ出力("clsEOSCD,      " _
                     & "店舗ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintTENPO, "00000") _
                     & "     仕入先ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mintSIIRE, "000000") _
                     & " 仕入先単品ｺｰﾄﾞ:" & Format(mudtEOSCD(0).mlngEOSCD, "0000000000000") _
                     & " を仕入単品マスターから削除しました。   " _
                     & "担当者:" & Format(mlngTANTO, "00000") _
                     )
            End If

            ' True means the statement ran and committed, even if it matched no rows, such as a
            ' DELETE for a missing key.
            Return True

        Catch ex As Exception
            'ロールバック
            mtrnOracle.Rollback()

            ' The rollback above undoes only this statement, since the transaction was begun for
            ' it alone.
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return False

        Finally
        End Try

    End Function
    ''' <summary>
    ''' インデックス　Get
    ''' </summary>
    ''' <param name="DBTable"></param>
    ''' <returns></returns>
    Public Function fncSQL_DataTable_Index_Get(ByRef DBTable As DataTable) As Boolean
        fncSQL_DataTable_Index_Get = False
        Dim strSQL As String = Nothing

        ' Loads TENPO, SIIRE, JAN and EOSCD for every row of mintKaisya into the caller's table,
        ' with NULLs as 0, ordered by TENPO, SIIRE and then EOSCD (select positions 1, 2 and 4).
        strSQL = " SELECT NVL(TENPO, 0) AS TENPO" & vbNewLine
        strSQL = strSQL & "       ,NVL(SIIRE, 0) AS SIIRE" & vbNewLine
        strSQL = strSQL & "       ,NVL(JAN,   0) AS JAN  " & vbNewLine
        strSQL = strSQL & "       ,NVL(EOSCD, 0) AS EOSCD" & vbNewLine
        strSQL = strSQL & "   FROM EOSCD    " & vbNewLine
        strSQL = strSQL & "  WHERE KAISYA = " & mintKaisya
        strSQL = strSQL & " ORDER BY 1,2,4 "

        ' Also cleared before the query, so a failing query returns False with an empty table,
        ' unlike fncSQL_DataTable_EXEC.
        DBTable.Clear()

        Try
            'SQL実行
            With mcmdMate
                .CommandText = strSQL    'SQL文設定 
                .Connection = mcnnMate   'コネクション設定
            End With

            'SQL実行（DataReader取得）
            drdMate = mcmdMate.ExecuteReader()
            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)

            fncSQL_DataTable_Index_Get = True

        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            fncSQL_DataTable_Index_Get = False

        Finally
        End Try

        ' Closes the shared reader whether or not loading succeeded, and the Nothing check covers
        ' a failure before any reader existed.
        If drdMate IsNot Nothing AndAlso drdMate.IsClosed = False Then
            drdMate.Close()
        End If

        Exit Function
    End Function
    ''' <summary>
    ''' Runs one statement inside whatever transaction the caller stored in mtrnOracle and does not
    ''' commit, so the caller can commit or roll back several statements together. On error it rolls
    ''' back that whole transaction, undoing earlier statements run in it, and returns False;
    ''' nothing is written to psbログ出力 on success.
    ''' </summary>
    Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean

        Try

            '***  SQL WRITE実行
            With mcmdMate
                .CommandType = CommandType.Text 'コマンドタイプ設定
                .CommandText = strSQL           'SQL文設定
                .Connection = mcnnMate          'コネクション設定
            End With

            'トランザクション生成
            mcmdMate.Transaction = mtrnOracle


            '***  SQL EXEC
            mcmdMate.ExecuteNonQuery()


            Return True

        Catch ex As Exception
            'ロールバック
            mtrnOracle.Rollback()

            mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Return False

        Finally
        End Try

    End Function
End Class
