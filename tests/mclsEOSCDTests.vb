''' <summary>
''' Every job of mclsEOSCD, run as a caller joins it against the server that stubs/pgserver.sh
''' starts. Each test works on a company (KAISYA) of its own.
''' </summary>
Public Class mclsEOSCDTests
    ''' <summary>
    ''' Same default server as the example program, and the same variable EOSCD_CONNECTION points
    ''' both at another database.
    ''' </summary>
    Private Shared ReadOnly mstrConnection As String =
        If(Environment.GetEnvironmentVariable("EOSCD_CONNECTION"), "Host=localhost;Port=55432;Username=postgres;Database=eoscd")
    ''' <summary>
    ''' The file mclsCommDB appends to; tests read it before and after an action and check only the
    ''' new tail, so lines from earlier runs don't matter.
    ''' </summary>
    Private Shared ReadOnly mstrLogPath As String = Path.Combine(AppContext.BaseDirectory, "clsCommDB.log")
    ''' <summary>
    ''' Taken once when the class loads; every check of SETDATE, HENDATE or KOSDATE against today
    ''' compares with this value.
    ''' </summary>
    Private Shared ReadOnly mintToday As Integer = CInt(Format(Now, "yyyyMMdd"))
    Private Const JAN_A As Long = 4900000000001
    Private Const JAN_B As Long = 4900000000002

    'Empties the company's rows of EOSCD and SYOHN and opens an mclsEOSCD for it.
    Private Function Open(intKaisya As Integer) As mclsEOSCD
        ' Each test passes its own company number (901 to 912, plus 920), so wiping that company's
        ' rows in both tables gives it an empty start without touching the others.
        Exec("DELETE FROM EOSCD WHERE KAISYA = @KAISYA", intKaisya)
        Exec("DELETE FROM SYOHN WHERE KAISYA = @KAISYA", intKaisya)
        Dim eoscd As New mclsEOSCD
        eoscd.mcnnMate.ConnectionString = mstrConnection
        eoscd.mcnnMate.Open()
        ' Only the company is set here; each test sets the store, supplier, code or JAN its job
        ' needs.
        eoscd.mintKaisya = intKaisya
        Return eoscd
    End Function

    Private Function Exec(strSQL As String, intKaisya As Integer) As DataRow()
        Dim dtb As New DataTable
        Using cnn As New NpgsqlConnection(mstrConnection), cmd As New NpgsqlCommand(strSQL, cnn)
            cnn.Open()
            cmd.Parameters.AddWithValue("KAISYA", intKaisya)
            dtb.Load(cmd.ExecuteReader())
        End Using
        Return dtb.Select()
    End Function

    'The company's EOSCD rows by TENPO, SIIRE, EOSCD.
    Private Function Rows(intKaisya As Integer) As DataRow()
        ' This fixed order lets tests take (0) and compare sequences such as 1-1-3, 1-1-9, 1-2-1,
        ' 2-1-1.
        Return Exec("SELECT * FROM EOSCD WHERE KAISYA = @KAISYA ORDER BY TENPO, SIIRE, EOSCD", intKaisya)
    End Function

    Private Function Register(eoscd As mclsEOSCD, intTenpo As Integer, intSiire As Integer, lngEoscd As Long, lngJAN As Long) As Boolean
        ' Clearing first keeps the previous entry's values out of mudtEOSCD(0); the entry stays
        ' filled afterwards, and later calls in the same test rely on that.
        eoscd.sub仕入単品_Clear_All()
        With eoscd.mudtEOSCD(0)
            .mintKAISYA = eoscd.mintKaisya : .mintTENPO = intTenpo : .mintSIIRE = intSiire
            .mlngEOSCD = lngEoscd : .mlngJAN = lngJAN : .mstrPGMID = "tests"
        End With
        Return eoscd.fnc仕入単品_新規()
    End Function

    Private Function ReadLog() As String
        ' An empty string when no log exists yet, so Substring(strLog.Length) still works and
        ' gives the whole new log.
        Return If(File.Exists(mstrLogPath), File.ReadAllText(mstrLogPath), "")
    End Function

    ''' <summary>
    ''' Opens a transaction on the object's connection and runs the statements in order; at the
    ''' first failure it returns False without Commit, and
    ''' FailedWriteInTransaction_RollsBackWhatRanBefore checks that earlier statements then leave no
    ''' trace.
    ''' </summary>
    Private Function Write(eoscd As mclsEOSCD, ParamArray strSQLs() As String) As Boolean
        eoscd.mtrnOracle = eoscd.mcnnMate.BeginTransaction()
        For Each strSQL In strSQLs
            If Not eoscd.FncSQL_write_Exec_No(strSQL) Then Return False
        Next
        eoscd.mtrnOracle.Commit()
        Return True
    End Function

    <Fact>
    Public Sub Register_ReadsBackAndLogs()
        Dim eoscd = Open(901)
        Dim strLog = ReadLog()

        Assert.True(Register(eoscd, 12, 345, 7, JAN_A))

        Dim drw = Rows(901).Single()
        ' A new entry gets today as SETDATE and KOSDATE and 0 as HENDATE.
        Assert.Equal({mintToday, 0, mintToday}, {CInt(drw("SETDATE")), CInt(drw("HENDATE")), CInt(drw("KOSDATE"))})
        ' Codes in the message are zero-padded: store 12 to five digits (00012), supplier 345 to
        ' six (000345), code 7 to thirteen (0000000000007).
        Assert.Contains("店舗ｺｰﾄﾞ:00012     仕入先ｺｰﾄﾞ:000345 仕入先単品ｺｰﾄﾞ:0000000000007 を仕入単品マスターに新規登録しました。",
                        ReadLog().Substring(strLog.Length))
        ' Blanking the JAN, then the code, shows that each get fills that field from the row the
        ' remaining fields of mudtEOSCD(0) find.
        eoscd.mudtEOSCD(0).mlngJAN = 0
        Assert.True(eoscd.fnc仕入単品_get())
        Assert.Equal(JAN_A, eoscd.mudtEOSCD(0).mlngJAN)
        eoscd.mudtEOSCD(0).mlngEOSCD = 0
        Assert.True(eoscd.fnc仕入単品CD_get())
        Assert.Equal(7L, eoscd.mudtEOSCD(0).mlngEOSCD)
    End Sub

    <Fact>
    Public Sub Change_KeepsJanUnlessFlagFiveIsSet()
        Dim eoscd = Open(902)
        Register(eoscd, 1, 1, 1, JAN_A)
        ' HENDATE is moved to a past date so that the change's own stamp of today can be seen.
        Exec("UPDATE EOSCD SET HENDATE = 20200101 WHERE KAISYA = @KAISYA", 902)
        eoscd.mudtEOSCD(0).mlngJAN = JAN_B

        ' With flag 5 unset the change still stamps HENDATE but keeps the stored JAN_A, ignoring
        ' the JAN_B in mudtEOSCD(0).
        Assert.True(eoscd.fnc仕入単品_変更())
        Assert.Equal(JAN_A, CLng(Rows(902)(0)("JAN")))
        Assert.Equal(mintToday, CInt(Rows(902)(0)("HENDATE")))

        eoscd.mbln有効(5) = True
        Assert.True(eoscd.fnc仕入単品_変更())
        Assert.Equal(JAN_B, CLng(Rows(902)(0)("JAN")))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheEntry()
        Dim eoscd = Open(903)
        Register(eoscd, 1, 1, 2, JAN_B)
        Register(eoscd, 1, 1, 1, JAN_A)

        ' mudtEOSCD(0) still holds code 1 from the last Register, so only that entry goes and code
        ' 2 is left.
        Assert.True(eoscd.fnc仕入単品_削除())

        Assert.False(eoscd.fnc仕入単品_get())
        Assert.Equal(2L, CLng(Rows(903).Single()("EOSCD")))
    End Sub

    <Fact>
    Public Sub NextCode_IsOneAboveTheHighest()
        Dim eoscd = Open(904)
        eoscd.mintTenpo = 1 : eoscd.mintSiire = 1
        ' With no entries the next code is 1.
        Assert.Equal(1L, eoscd.FncEOSCD_Auto_Get())

        Register(eoscd, 1, 1, 5, JAN_A)
        Register(eoscd, 1, 1, 12, JAN_B)
        ' Codes 5 and 12 give 13: one above the highest, not the count plus one.
        Assert.Equal(13L, eoscd.FncEOSCD_Auto_Get())
    End Sub

    <Fact>
    Public Sub Check_GivesTheJanOfAnExistingCode()
        Dim eoscd = Open(905)
        Register(eoscd, 1, 1, 3, JAN_A)
        eoscd.mintTenpo = 1 : eoscd.mintSiire = 1 : eoscd.mlngEoscd = 3
        ' A found code puts its JAN, as text, into mstrEoscd_Name; a missing code answers False
        ' and empties it.
        Assert.True(eoscd.fncEoscd_Check())
        Assert.Equal(JAN_A.ToString(), eoscd.mstrEoscd_Name)

        eoscd.mlngEoscd = 4
        Assert.False(eoscd.fncEoscd_Check())
        Assert.Equal("", eoscd.mstrEoscd_Name)
    End Sub

    <Fact>
    Public Sub Lists_LoadQueriesAndTheCompanysIndex()
        ' A row of company 920 with the same store, supplier and code shows that the index holds
        ' only mintKaisya's company.
        Register(Open(920), 1, 1, 1, JAN_A)
        Dim eoscd = Open(906)
        Register(eoscd, 2, 1, 1, JAN_A)
        Register(eoscd, 1, 2, 1, JAN_A)
        Register(eoscd, 1, 1, 9, JAN_A)
        Register(eoscd, 1, 1, 3, JAN_B)

        ' The query's rows land in mDBTable; only code 3 carries JAN_B.
        Assert.True(eoscd.fncSQL_DataTable_EXEC("SELECT EOSCD, JAN FROM EOSCD WHERE KAISYA = 906 AND JAN = 4900000000002"))
        Assert.Equal(3L, CLng(eoscd.mDBTable.Rows.Cast(Of DataRow).Single()("EOSCD")))

        Dim dtbIndex As New DataTable
        Assert.True(eoscd.fncSQL_DataTable_Index_Get(dtbIndex))
        ' Registered out of order, the rows come back sorted by store, supplier and code.
        Assert.Equal({"1-1-3", "1-1-9", "1-2-1", "2-1-1"},
                     dtbIndex.Rows.Cast(Of DataRow).Select(Function(drw) $"{drw("TENPO")}-{drw("SIIRE")}-{drw("EOSCD")}"))
    End Sub

    <Fact>
    Public Sub StoreCopy_CopiesOneProductsEntries()
        Dim eoscd = Open(907)
        Register(eoscd, 1, 1, 1, JAN_A)
        Register(eoscd, 1, 2, 5, JAN_A)
        Register(eoscd, 1, 1, 2, JAN_B)
        ' Old dates on the source rows show that the copies do not take the source's dates.
        Exec("UPDATE EOSCD SET SETDATE = 20200101, HENDATE = 20200102 WHERE KAISYA = @KAISYA", 907)
        Dim strSQL As String = ""
        eoscd.mintTenpo_S = 1 : eoscd.mintTenpo = 3 : eoscd.mlngJAN = JAN_A

        ' Fnc店間コピー only builds the SQL into strSQL and Write runs it; from store 1 (mintTenpo_S)
        ' to store 3 (mintTenpo) only the JAN_A entries (supplier 1 code 1, supplier 2 code 5) are
        ' copied, each dated today, 0, today.
        Assert.True(eoscd.Fnc店間コピー(strSQL))
        Assert.True(Write(eoscd, strSQL))

        Dim drwCopies = Rows(907).Where(Function(drw) CInt(drw("TENPO")) = 3).ToArray()
        Assert.Equal({"1-1", "2-5"}, drwCopies.Select(Function(drw) $"{drw("SIIRE")}-{drw("EOSCD")}"))
        Assert.All(drwCopies, Sub(drw) Assert.Equal({mintToday, 0, mintToday}, {CInt(drw("SETDATE")), CInt(drw("HENDATE")), CInt(drw("KOSDATE"))}))
    End Sub

    <Fact>
    Public Sub StoreMerge_InsertsTheFilteredEntriesMissingInTheTarget()
        Dim eoscd = Open(908)
        ' SYOHN lists JAN_A as live and JAN_B with a DELDATE, so the filter C.DELDATE = 0 picks
        ' only JAN_A.
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, DELDATE) VALUES (@KAISYA, 1, 4900000000001, 0), (@KAISYA, 1, 4900000000002, 20201231)", 908)
        Register(eoscd, 1, 1, 1, JAN_A)
        Register(eoscd, 1, 1, 3, JAN_A)
        Register(eoscd, 1, 1, 2, JAN_B)
        Register(eoscd, 2, 1, 1, JAN_A)
        ' Old dates tell the store 2 row that already exists apart from rows the merge inserts.
        Exec("UPDATE EOSCD SET SETDATE = 20200101, KOSDATE = 20200101 WHERE KAISYA = @KAISYA", 908)
        Dim strSQL As String = ""

        ' The test calls this first and expects 0 before building the merge SQL.
        Assert.Equal(0, eoscd.PrepareColumNameEoscd())
        eoscd.mintTenpo = 2
        ' Store 2 already has supplier 1 code 1, so of store 1's JAN_A entries only code 3 is
        ' inserted, dated today; the existing row keeps 20200101 and JAN_B's code 2 is left out.
        eoscd.sub店間マージ_SQL(strSQL, "WHERE C.KAISYA = 908 AND C.TENPO = 1 AND C.DELDATE = 0")
        Assert.True(Write(eoscd, strSQL))

        Assert.Equal({"1-1-20200101-20200101", "1-3-" & mintToday & "-" & mintToday},
                     Rows(908).Where(Function(drw) CInt(drw("TENPO")) = 2).Select(Function(drw) $"{drw("SIIRE")}-{drw("EOSCD")}-{drw("SETDATE")}-{drw("KOSDATE")}"))
    End Sub

    <Fact>
    Public Sub ProductDeletes_RemoveTheProductsEntriesOfTheStore()
        Dim eoscd = Open(909)
        Exec("INSERT INTO SYOHN (KAISYA, TENPO, CD, BUMON) VALUES (@KAISYA, 1, 4900000000002, 5), (@KAISYA, 1, 4900000000003, 6)", 909)
        Register(eoscd, 1, 1, 1, JAN_A)
        Register(eoscd, 1, 2, 2, JAN_A)
        Register(eoscd, 1, 1, 3, JAN_B)
        Register(eoscd, 1, 1, 4, 4900000000003)
        Register(eoscd, 2, 1, 1, JAN_A)
        Dim strSQL As String = "", strMergeSQL As String = ""
        eoscd.mintTenpo = 1 : eoscd.mlngJAN = JAN_A

        ' The first SQL removes store 1's JAN_A entries of every supplier (codes 1 and 2); the
        ' second removes entries of products the filter picks, here JAN_B in BUMON 5 (code 3).
        ' Code 4 (BUMON 6) and store 2's JAN_A entry remain.
        eoscd.Sub仕入単品_削除_商品_SQL(strSQL)
        eoscd.Sub仕入単品_削除_商品_MERGE_SQL(strMergeSQL, "WHERE C.KAISYA = 909 AND C.BUMON = 5")
        Assert.True(Write(eoscd, strSQL, strMergeSQL))

        Assert.Equal({"1-4", "2-1"}, Rows(909).Select(Function(drw) $"{drw("TENPO")}-{drw("EOSCD")}"))
    End Sub

    <Fact>
    Public Sub FailedRegister_AnswersFalseKeepsTheRowAndLogsTheSQL()
        Dim eoscd = Open(910)
        Register(eoscd, 1, 1, 1, JAN_A)
        Dim strLog = ReadLog()

        ' Same store, supplier and code as the entry above but another JAN: the insert fails,
        ' answers False and leaves the first row.
        Assert.False(Register(eoscd, 1, 1, 1, JAN_B))

        Assert.Equal(JAN_A, CLng(Rows(910).Single()("JAN")))
        ' The logged SQL starts with a space and has double spaces, hence the pattern; .* reaches
        ' the new JAN further on.
        Assert.Matches("ERROR clsEOSCD, SQL: INSERT  INTO  EOSCD .*4900000000002", ReadLog().Substring(strLog.Length))
    End Sub

    <Fact>
    Public Sub FailedWriteInTransaction_RollsBackWhatRanBefore()
        Dim eoscd = Open(911)
        Register(eoscd, 1, 1, 1, JAN_A)
        Dim strSQL As String = ""
        eoscd.mintTenpo = 1 : eoscd.mlngJAN = JAN_A
        eoscd.Sub仕入単品_削除_商品_SQL(strSQL)

        ' The second statement fails after the DELETE has already run inside the transaction.
        Assert.False(Write(eoscd, strSQL, "DELETE FROM NO_SUCH_TABLE"))

        ' The entry survives, so the DELETE was not committed.
        Assert.Single(Rows(911))
    End Sub

    <Fact>
    Public Sub FailedQuery_AnswersFalseAndLogsTheSQL()
        Dim eoscd = Open(912)
        Dim strLog = ReadLog()

        Assert.False(eoscd.fncSQL_DataTable_EXEC("SELECT NO_SUCH_COLUMN FROM EOSCD"))

        ' The line follows psbログ出力ERR: ERROR, the program id clsEOSCD, then SQL: and the text as
        ' passed.
        Assert.Contains("ERROR clsEOSCD, SQL:SELECT NO_SUCH_COLUMN FROM EOSCD", ReadLog().Substring(strLog.Length))

        'The first queries of an object whose connection is not open fail before any reader exists.
        Dim eoscdClosed As New mclsEOSCD
        ' On failure the next code is still 1, the same as for an empty table, so 1 alone doesn't
        ' show that the query ran.
        Assert.Equal(1L, eoscdClosed.FncEOSCD_Auto_Get())
        Assert.False(eoscdClosed.fncEoscd_Check())
        Assert.False(eoscdClosed.fncSQL_DataTable_Index_Get(New DataTable))
    End Sub
End Class
