''' <summary>
''' Builds and runs SQL queries against year-suffixed tables (the table name plus sYearTag), using
''' the connection settings dsnCompType and dsnCompStr through getdata. It computes the next voucher
''' number for two master tables, returns lookup tables for customers, branches, account groups,
''' account types and control accounts, and totals an account's closing balance. GetCtrlAccounts and
''' GetGLBalance build their SQL in the shared module-level mQuery, while the two numbering
''' functions each declare a local mQuery that hides it.
''' </summary>
Public Module GLModule
    ''' <summary>
    ''' This mQuery is shared at module level, so each call that uses it overwrites the text left by
    ''' the previous call.
    ''' </summary>
    Dim mQuery, mstrPass As String
    Dim mvochtype, mvochno As String

    ''' <summary>
    ''' Voucher numbers are the yyMM of mvochdate followed by a five-digit serial, and are counted
    ''' separately per voucher type, branch and month; the month filter compares the first four
    ''' characters of vochno with that prefix.
    ''' </summary>
    Public Function ChckDMVno(ByVal mvochdate, ByVal mvochtype, ByVal mbrancode) As String
        Dim mtable As DataTable
        Dim mQuery As String = "select max(vochno) as MaxVochno "
        mQuery &= "from dmmast" & sYearTag & " "
        mQuery &= "where vochtype='" & Replace(mvochtype & "", "'", "''") & "' and brancode=" & mbrancode & " "
        mQuery &= "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        mtable = getdata(dsnCompType, dsnCompStr, mQuery)
        ' When the month has no vouchers yet, MAX returns a NULL row here or no row at all, and
        ' numbering starts at serial 00001, for example "240300001" for the prefix "2403".
        If mtable.Rows.Count < 1 Then Return Format(mvochdate, "yyMM") & "00001"
        If IsDBNull(mtable.Rows(0).Item("MaxVochno")) Then Return Format(mvochdate, "yyMM") & "00001"
        ' The highest number is converted to a number and incremented, so "240300017" becomes
        ' "240300018". After serial 99999 the increment carries into the yyMM digits.
        Return Format(Val(mtable.Rows(0).Item("maxvochno")) + 1, "000000000")
    End Function

    ''' <summary>
    ''' This uses the same numbering as ChckDMVno, but reads the maximum from glmast instead of
    ''' dmmast.
    ''' </summary>
    Public Function ChckGLVno(ByVal mvochdate, ByVal mvochtype, ByVal mbrancode) As String
        Dim mtable As DataTable
        Dim mQuery As String = "select max(vochno) as MaxVochno "
        mQuery &= "from glmast" & sYearTag & " "
        mQuery &= "where vochtype='" & Replace(mvochtype & "", "'", "''") & "' and brancode=" & mbrancode & " "
        mQuery &= "and left(vochno,4)='" & Format(mvochdate, "yyMM") & "' "
        mtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mtable.Rows.Count < 1 Then Return Format(mvochdate, "yyMM") & "00001"
        If IsDBNull(mtable.Rows(0).Item("MaxVochno")) Then Return Format(mvochdate, "yyMM") & "00001"
        Return Format(Val(mtable.Rows(0).Item("maxvochno")) + 1, "000000000")
    End Function

    Public Function GetCustomers() As DataTable
        ' Only the current branch's CUSTOMERS accounts with ctrldetl=2 are returned, sorted by
        ' description.
        Return getdata(dsnCompType, dsnCompStr, "select * from glaccts" & sYearTag & " where brancode=" & sBranCode & " and accttype='CUSTOMERS' and ctrldetl=2 order by acctdesc")
    End Function
    Public Function GetBranches() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select * from adbranches order by brandesc")
    End Function
    Public Function GetAcctGroup() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select acctgroup from glacctgroup order by acctgroup")
    End Function
    Public Function GetAcctType() As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select AcctType from glAcctType order by accttype")
    End Function
    Public Function GetCtrlAccounts(ByVal m_accttype) As DataTable
        ' A blank or whitespace-only type returns every control account; otherwise any quotes in
        ' the type are doubled before the filter is applied.
        If Len(Trim(m_accttype)) <= 0 Then
            mQuery = "select ctrldesc,ctrlcode from glcontrols" & sYearTag & " order by ctrldesc"
        Else
            mQuery = "select ctrldesc,ctrlcode from glcontrols" & sYearTag & " where accttype='" & Replace(m_accttype & "", "'", "''") & "' order by ctrldesc"
        End If
        Return getdata(dsnCompType, dsnCompStr, mQuery)
    End Function
    ''' <summary>
    ''' The balance is the opening amount, plus signed transactions, plus link debits, minus link
    ''' credits. Rows whose iscancel is at or below 0, or NULL, are counted. For example, opening
    ''' 100, transactions +50 and -30, link debit 20 and link credit 10 give 130.
    ''' </summary>
    Public Function GetGLBalance(ByVal m_glcode As Object) As Double
        Dim mtable As DataTable
        Dim mAmount As Double = 0
        mQuery = "select sum(dt.closamnt) as closamnt "
        mQuery &= "from ("

        mQuery &= "select sum(isnull(a.openamnt,0)) as closamnt "
        mQuery &= "from glaccts" & sYearTag & " a "
        mQuery &= "where (a.iscancel is null or a.iscancel<=0) and a.acctcode='" & Replace(m_glcode & "", "'", "''") & "' "
        mQuery &= "union all "

        ' drcrsign carries the debit or credit direction, so multiplying by it turns each amount
        ' into a signed value.
        mQuery &= "select sum(isnull(a.amount,0)*a.drcrsign) as closamnt "
        mQuery &= "from gltran" & sYearTag & " a "
        mQuery &= "where (a.iscancel is null or a.iscancel<=0) and a.acctcode='" & Replace(m_glcode & "", "'", "''") & "' "
        mQuery &= "union all "

        mQuery &= "select sum(isnull(a.dramount,0)) as closamnt "
        mQuery &= "from gltranlink" & sYearTag & " a "
        mQuery &= "where (a.iscancel is null or a.iscancel<=0) and a.dracctcode='" & Replace(m_glcode & "", "'", "''") & "' "
        mQuery &= "union all "

        ' Link credits are negated so that they reduce the balance.
        mQuery &= "select sum(isnull(a.cramount,0)*-1) as closamnt "
        mQuery &= "from gltranlink" & sYearTag & " a "
        mQuery &= "where (a.iscancel is null or a.iscancel<=0) and a.cracctcode='" & Replace(m_glcode & "", "'", "''") & "' "

        mQuery &= ") dt "

        mtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If mtable.Rows.Count < 1 Then Return mAmount
        ' SUM ignores NULL subtotals, so the result is NULL only when all four parts are empty; in
        ' that case the function returns 0.
        If IsDBNull(mtable.Rows(0).Item("closamnt")) Then Return mAmount
        mAmount = Val(mtable.Rows(0).Item("closamnt"))
        Return mAmount
    End Function
End Module
