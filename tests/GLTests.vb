' Runs against the database that stubs/sqlserver.sh creates; each test loads the data below anew.
Public Class GLTests
    Const mConnStr = "Host=localhost;Username=postgres;Password=postgres;Database=gl"
    ''' <summary>
    ''' The year-25 tables are created empty with the same columns as their base tables, and the
    ''' truncate resets every table, so each run starts from exactly these rows.
    ''' </summary>
    Const mData = "create table if not exists glaccts25 (like glaccts); create table if not exists gltran25 (like gltran); create table if not exists gltranlink25 (like gltranlink);
truncate glaccts25, gltran25, gltranlink25, dmmast, glmast, glaccts, adbranches, glacctgroup, glAcctType, glcontrols, gltran, gltranlink;
insert into dmmast values ('JV',1,'250300017'),('JV',1,'250300009'),('JV',2,'250300050'),('PV',1,'250300070'),('JV',1,'250400090');
insert into glmast values ('JV',1,'250300005');
insert into glaccts values ('C1','Zeta',1,'CUSTOMERS',2,1000,0),('C2','Alpha',1,'CUSTOMERS',2,null,null),
 ('C3','Beta',2,'CUSTOMERS',2,70,1),('S1','Supplier',1,'SUPPLIERS',2,null,null),('K1','Control',1,'CUSTOMERS',1,null,null);
insert into adbranches values (2,'North'),(1,'Head');
insert into glacctgroup values ('LIABILITY'),('ASSET');
insert into glAcctType values ('SUPPLIERS'),('CUSTOMERS');
insert into glcontrols values ('K2','Trade','CUSTOMERS'),('K1','Cash','BANK'),('K3','Debtors','CUSTOMERS');
insert into gltran values ('C2',200,1,0),('C2',50,-1,null),('C1',500,1,1);
insert into gltranlink values ('C1',200,'B1',200,0),('B1',50,'C1',50,0),('C2',150,'B1',150,null),('C1',999,'B1',999,1),('B1',7,'C1',7,2);"
    ReadOnly mMarch As Date = #3/15/2025#

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor reloads the data and resets
    ''' the shared module fields before every test.
    ''' </summary>
    Public Sub New()
        DbProviderFactories.RegisterFactory("Npgsql", NpgsqlFactory.Instance)
        dsnCompType = "Npgsql"
        dsnCompStr = mConnStr
        sBranCode = "1"
        ' The reset is needed because one test sets sYearTag to "25", and the module field would
        ' keep that value for later tests.
        sYearTag = ""
        Using mconn As New NpgsqlConnection(mConnStr)
            mconn.Open()
            Call New NpgsqlCommand(mData, mconn).ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Col(ByVal mtable As DataTable, ByVal mname As String) As String
        ' Values are joined in row order, so these assertions also check the sort order.
        Return String.Join(",", From mrow As DataRow In mtable.Rows Select mrow(mname))
    End Function

    <Fact> Sub ChckDMVnoFollowsHighestOfSameTypeBranchAndMonth()
        ' Of the March JV rows for branch 1 (017 and 009), the highest is 017, so 018 is expected;
        ' branch 2, PV and April rows do not count.
        Assert.Equal("250300018", ChckDMVno(mMarch, "JV", 1))
    End Sub

    <Fact> Sub ChckGLVnoCountsApartFromDmmast()
        ' glmast holds only 250300005, so 006 is expected even though dmmast reaches 017.
        Assert.Equal("250300006", ChckGLVno(mMarch, "JV", 1))
    End Sub

    <Fact> Sub EmptyMonthStartsAtOne()
        Assert.Equal("250500001", ChckDMVno(#5/2/2025#, "JV", 1))
        Assert.Equal("250400001", ChckGLVno(#4/2/2025#, "JV", 1))
    End Sub

    <Fact> Sub GetCustomersListsCustomersOfTheBranch()
        ' C3 (branch 2), S1 (SUPPLIERS) and K1 (fifth value 1) are expected to be left out.
        Assert.Equal("Alpha,Zeta", Col(GetCustomers(), "acctdesc"))
    End Sub

    <Fact> Sub GetBranchesSortsByName()
        Assert.Equal("Head,North", Col(GetBranches(), "brandesc"))
    End Sub

    <Fact> Sub GetAcctGroupSorts()
        Assert.Equal("ASSET,LIABILITY", Col(GetAcctGroup(), "acctgroup"))
    End Sub

    <Fact> Sub GetAcctTypeSorts()
        Assert.Equal("CUSTOMERS,SUPPLIERS", Col(GetAcctType(), "accttype"))
    End Sub

    <Fact> Sub GetCtrlAccountsOfAType()
        Assert.Equal("Debtors,Trade", Col(GetCtrlAccounts("CUSTOMERS"), "ctrldesc"))
    End Sub

    <Fact> Sub GetCtrlAccountsBlankTypeListsAll()
        Assert.Equal("Cash,Debtors,Trade", Col(GetCtrlAccounts(" "), "ctrldesc"))
    End Sub

    <Fact> Sub GetGLBalanceAddsOpeningAndLinksLeavingOutCancelled()
        ' 1000 opening + 200 link − 50 link = 1150; rows flagged 1 or 2 (500, 999, 7) are not
        ' counted.
        Assert.Equal(1150.0, GetGLBalance("C1"))
        ' Year 25's tables are empty.
        sYearTag = "25"
        Assert.Equal(0.0, GetGLBalance("C1") + GetGLBalance("C2"))
    End Sub

    <Fact> Sub GetGLBalanceSignsEntriesAndKeepsEqualSums()
        ' Entries 200 - 50 and a link debit of 150: two equal partial sums.
        Assert.Equal(300.0, GetGLBalance("C2"))
        ' C3's only amount is its 70 opening, on a branch-2 row flagged 1.
        Assert.Equal(0.0, GetGLBalance("C3"))
    End Sub

    <Fact> Sub QuoteInArgumentDoesNotBreakQuery()
        ' No voucher type matches, so the sequence starts at 001 without a query error.
        Assert.Equal("250300001", ChckDMVno(mMarch, "J'V", 1))
        Assert.Equal("250300001", ChckGLVno(mMarch, "J'V", 1))
        Assert.Equal(0, GetCtrlAccounts("O'Neil").Rows.Count)
        Assert.Equal(0.0, GetGLBalance("O'Neil"))
    End Sub
End Class
