''' <summary>
''' A caller of mclsEOSCD: registers two entries of store 1 and supplier 100 of company 1, reads,
''' changes and lists them, and copies one product to store 2. The connection string comes from
''' EOSCD_CONNECTION.
''' </summary>
Module Program
    Sub Main()
        Dim eoscd As New mclsEOSCD
        Dim strSQL As String = ""

        eoscd.mcnnMate.ConnectionString = If(Environment.GetEnvironmentVariable("EOSCD_CONNECTION"),
                                             "Host=localhost;Port=55432;Username=postgres;Database=eoscd")
        eoscd.mcnnMate.Open()

        '新規登録: codes 1 and 2; an entry left by an earlier run is deleted first
        For lngEOSCD As Long = 1 To 2
            eoscd.sub仕入単品_Clear_All()
            With eoscd.mudtEOSCD(0)
                .mintKAISYA = 1 : .mintTENPO = 1 : .mintSIIRE = 100
                .mlngEOSCD = lngEOSCD : .mlngJAN = 4900000000000 + lngEOSCD : .mstrPGMID = "example"
            End With
            eoscd.fnc仕入単品_削除()
            Console.WriteLine("register code {0}: {1}", lngEOSCD, eoscd.fnc仕入単品_新規())
        Next

        eoscd.mintKaisya = 1 : eoscd.mintTenpo = 1 : eoscd.mintSiire = 100
        Console.WriteLine("next code: {0}", eoscd.FncEOSCD_Auto_Get())

        '取得: the JAN of code 2, then the code of that JAN
        Console.WriteLine("get: {0}, JAN {1}", eoscd.fnc仕入単品_get(), eoscd.mudtEOSCD(0).mlngJAN)
        Console.WriteLine("get code: {0}, code {1}", eoscd.fnc仕入単品CD_get(), eoscd.mudtEOSCD(0).mlngEOSCD)

        '変更: a new JAN for code 2
        eoscd.mudtEOSCD(0).mlngJAN = 4900000000009
        eoscd.mbln有効(5) = True
        Console.WriteLine("change: {0}", eoscd.fnc仕入単品_変更())

        '店間コピー: the entries of JAN 4900000000001 from store 1 take the place of store 2's
        eoscd.mlngJAN = 4900000000001 : eoscd.mintTenpo_S = 1 : eoscd.mintTenpo = 2
        eoscd.mtrnOracle = eoscd.mcnnMate.BeginTransaction()
        eoscd.Sub仕入単品_削除_商品_SQL(strSQL)
        If eoscd.FncSQL_write_Exec_No(strSQL) AndAlso eoscd.Fnc店間コピー(strSQL) AndAlso eoscd.FncSQL_write_Exec_No(strSQL) Then
            eoscd.mtrnOracle.Commit()
            Console.WriteLine("copy to store 2: True")
        Else
            Console.WriteLine("copy to store 2: False")
        End If

        '一覧: TENPO, SIIRE, JAN, EOSCD of company 1
        Dim dtbIndex As New DataTable
        Console.WriteLine("list: {0}", eoscd.fncSQL_DataTable_Index_Get(dtbIndex))
        For Each drwIndex As DataRow In dtbIndex.Rows
            Console.WriteLine("  {0}", String.Join(", ", drwIndex.ItemArray))
        Next

        eoscd.mcnnMate.Close()
    End Sub
End Module
