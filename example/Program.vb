' Calls each job once: connection string, branch, voucher date (yyyy-MM-dd), voucher type,
' account type, account code.
Module Program
    Sub Main(ByVal args As String())
        ' Registration has to come before any query, because getdata looks the factory up by the
        ' invariant name stored in dsnCompType.
        DbProviderFactories.RegisterFactory("Npgsql", NpgsqlFactory.Instance)
        dsnCompType = "Npgsql"
        dsnCompStr = args(0)
        sBranCode = args(1)
        ' Throws FormatException unless the text is exactly yyyy-MM-dd, such as 2025-03-15; the
        ' same voucher type, args(3), feeds both voucher checks.
        Dim mvochdate As Date = Date.ParseExact(args(2), "yyyy-MM-dd", Nothing)
        Console.WriteLine("DM voucher: " & ChckDMVno(mvochdate, args(3), sBranCode))
        Console.WriteLine("GL voucher: " & ChckGLVno(mvochdate, args(3), sBranCode))
        Show("Customers", GetCustomers())
        Show("Branches", GetBranches())
        Show("Account groups", GetAcctGroup())
        Show("Account types", GetAcctType())
        Show("Control accounts", GetCtrlAccounts(args(4)))
        Console.WriteLine("Balance: " & GetGLBalance(args(5)))
    End Sub

    Sub Show(ByVal mlabel As String, ByVal mtable As DataTable)
        Console.WriteLine(mlabel & ":")
        For Each mrow As DataRow In mtable.Rows
            ' Each row prints its column values in column order, separated by tabs.
            Console.WriteLine(String.Join(vbTab, mrow.ItemArray))
        Next
    End Sub
End Module
