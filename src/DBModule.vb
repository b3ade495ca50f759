Public Module DBModule
    ' The caller sets these: dsnCompType is the invariant name of a provider that it registered
    ' with DbProviderFactories.RegisterFactory, dsnCompStr that provider's connection string.
    Public dsnCompType, dsnCompStr As String
    ' Suffix of the year tables (glaccts & sYearTag) and the current branch code.
    Public sYearTag As String = ""
    Public sBranCode As String

    Public Function getdata(ByVal mtype As String, ByVal mconnstr As String, ByVal mquery As String) As DataTable
        Dim mfactory As DbProviderFactory = DbProviderFactories.GetFactory(mtype)
        Dim mtable As New DataTable
        Using mconn As DbConnection = mfactory.CreateConnection()
            mconn.ConnectionString = mconnstr
            Using madapter As DbDataAdapter = mfactory.CreateDataAdapter()
                madapter.SelectCommand = mconn.CreateCommand()
                madapter.SelectCommand.CommandText = mquery
                madapter.Fill(mtable)
            End Using
        End Using
        Return mtable
    End Function
End Module
