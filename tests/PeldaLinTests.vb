Imports PeldaLin
Imports ZaldaLia

Public Class PeldaLinTests
    ''' <summary>
    ''' The values are joined straight into the SQL text, so any quote in them must already be
    ''' doubled, as the GetBank test does.
    ''' </summary>
    Private Shared Sub AddBank(ByVal data As PeldaLinHelper, ByVal id As String, ByVal name As String, ByVal routing As String)
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, "INSERT INTO Banks (BankID, BankName, City, Zip, RoutingNo, NSFCharge) VALUES ('" & id & "','" & name & "','Austin','78701','" & routing & "',25.5)"))
    End Sub

    <Fact>
    Public Sub TestConnectionTellsRightFromWrongPassword()
        Dim data As PeldaLinHelper = Db.Connect()
        ' TestConnection returns True with the login the test connected with.
        Assert.True(data.TestConnection())
        Dim info As PeldaLinHelper.eLoginInfo = Db.LoginInfo()
        info.Password = "not-the-password"
        data.LoginInfo = info
        ' Once the copy with a wrong password is assigned to LoginInfo, TestConnection returns
        ' False instead of throwing and keeps the server's message in LastDataError.
        Assert.False(data.TestConnection())
        Assert.Contains("Access denied", data.LastDataError.GetException.Message)
    End Sub

    <Fact>
    Public Sub ConnectionStringFollowsTheDatabaseType()
        ' GetConnectionString is built from LoginInfo alone, so no server is needed for this test.
        Dim data As New PeldaLinHelper
        Dim info As New PeldaLinHelper.eLoginInfo With {.Server = "db1", .Database = "store", .UserName = "u", .Password = "p"}
        ' The two Access types use Database as the data source and ignore Server, the ACE string
        ' leaves out the user and password, and an undefined type value of 0 gives an empty
        ' string.
        Dim expected As New Dictionary(Of PeldaLinHelper.eDataBaseType, String) From {
            {PeldaLinHelper.eDataBaseType.SQL2K, "server=db1; User ID=u; Password=p; database=store; Trusted_Connection=False"},
            {PeldaLinHelper.eDataBaseType.SQL2005, "Data Source=db1;Initial Catalog=store;User ID=u;Password=p; Trusted_Connection = False"},
            {PeldaLinHelper.eDataBaseType.SQL2008, "Data Source=db1;Initial Catalog=store;User ID=u;Password=p; Trusted_Connection = False"},
            {PeldaLinHelper.eDataBaseType.MSACCESS, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=store;User Id=u;Password=p;"},
            {PeldaLinHelper.eDataBaseType.ORACLE, "Provider=msdaora;Data Source=db1;User Id=u;Password=p;"},
            {PeldaLinHelper.eDataBaseType.MYSQL, "Server=db1;Database=store;Uid=u;Pwd=p;"},
            {PeldaLinHelper.eDataBaseType.ACCESS2K7, "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=store;Persist Security Info=False;"},
            {CType(0, PeldaLinHelper.eDataBaseType), ""}}
        For Each pair In expected
            info.DatabaseType = pair.Key
            ' LoginInfo is assigned again on each pass so the changed DatabaseType takes effect.
            data.LoginInfo = info
            Assert.Equal(pair.Value, data.GetConnectionString)
        Next
        info.DatabaseType = PeldaLinHelper.eDataBaseType.MYSQL
        info.ServerPort = 3307
        data.LoginInfo = info
        ' A set ServerPort adds a Port part between Server and Database.
        Assert.Equal("Server=db1;Port=3307;Database=store;Uid=u;Pwd=p;", data.GetConnectionString)
    End Sub

    <Fact>
    Public Sub ExecuteDatasetOverloadsPagingAndTop()
        Dim data As PeldaLinHelper = Db.Connect("Banks")
        For i As Integer = 1 To 5
            AddBank(data, "B" & i, "Bank " & i, "00000000" & i)
        Next
        Dim cs As String = data.GetConnectionString
        Dim ds As DataSet = data.ExecuteDataset(cs, "SELECT * FROM Banks ORDER BY BankID")
        ' With no names given, the data set is named "DefaultDataSetName" and its table "Default".
        Assert.Equal("DefaultDataSetName", ds.DataSetName)
        Assert.Equal(5, ds.Tables("Default").Rows.Count)
        ' The start of 1 and count of 2 skip the first row, giving B2 and B3.
        ds = data.ExecuteDataset(cs, "SELECT * FROM Banks ORDER BY BankID", 1, 2)
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        Assert.Equal("B2", CStr(ds.Tables(0).Rows(0)("BankID")))
        ds = data.ExecuteDataset(cs, "SELECT * FROM Banks", "Named")
        Assert.Equal("Named", ds.DataSetName)
        ds = data.ExecuteDataset(cs, "SELECT BankID FROM Banks ORDER BY BankID", "Paged", 3, 0, "Rows")
        ' The start of 3 and count of 0 return the rows from B4 to the end, two in all, in the
        ' table named "Rows".
        Assert.Equal(2, ds.Tables("Rows").Rows.Count)
        Assert.Equal("B4", CStr(ds.Tables("Rows").Rows(0)(0)))
        ' The parameter name and value follow the table name, and @Routing picks out the third
        ' bank.
        ds = data.ExecuteDataset(cs, "SELECT BankName FROM Banks WHERE RoutingNo = @Routing", "DefaultDataSetName", 0, 0, "Default", "@Routing", "000000003")
        Assert.Equal("Bank 3", CStr(ds.Tables(0).Rows(0)(0)))
        ' A TOP clause is accepted: three rows come back, with B5 first under DESC.
        ds = data.ExecuteDataset(cs, "SELECT TOP 3 BankID FROM Banks ORDER BY BankID DESC")
        Assert.Equal(3, ds.Tables(0).Rows.Count)
        Assert.Equal("B5", CStr(ds.Tables(0).Rows(0)(0)))
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() data.ExecuteDataset(cs, "SELECT * FROM NoSuchTable"))
        ' A failing ExecuteDataset throws, and LastDataError keeps the SQL text in the exception's
        ' HelpLink.
        Assert.Equal("SELECT * FROM NoSuchTable", data.LastDataError.GetException.HelpLink)
    End Sub

    <Fact>
    Public Sub NonQueryAndScalarReportFailuresWithoutThrowing()
        Dim data As PeldaLinHelper = Db.Connect("Banks")
        Dim cs As String = data.GetConnectionString
        AddBank(data, "B1", "First", "111000025")
        Assert.True(data.ExecuteNonQuery(cs, "UPDATE Banks SET BankName = 'Renamed' WHERE BankID = 'B1'"))
        Assert.Equal(Of Object)("Renamed", data.ExecuteScalar(cs, "SELECT BankName FROM Banks WHERE BankID = 'B1'"))
        ' ExecuteScalar returns an empty string when no row matches, DBNull for a NULL value, and
        ' Nothing when the query fails, with the error message kept in LastDataError.
        Assert.Equal(Of Object)("", data.ExecuteScalar(cs, "SELECT BankName FROM Banks WHERE BankID = 'none'"))
        Assert.Equal(Of Object)(DBNull.Value, data.ExecuteScalar(cs, "SELECT NULL"))
        Assert.Null(data.ExecuteScalar(cs, "SELECT nothing FROM nowhere"))
        Assert.Contains("nowhere", data.LastDataError.GetException.Message)
        ' ExecuteNonQuery reports failure by returning False, and the failing SQL goes into
        ' HelpLink as it does for ExecuteDataset.
        Assert.False(data.ExecuteNonQuery(cs, "UPDATE NoSuchTable SET x = 1"))
        Assert.Equal("UPDATE NoSuchTable SET x = 1", data.LastDataError.GetException.HelpLink)
        ' ExecuteReader hands back a reader ready to Read, and the Using block disposes it.
        Using reader As IDataReader = data.ExecuteReader(cs, "SELECT BankName FROM Banks WHERE BankID = 'B1'")
            Assert.True(reader.Read())
            Assert.Equal("Renamed", reader.GetString(0))
        End Using
    End Sub

    <Fact>
    Public Sub FailuresAfterOpenGiveTheConnectionBack()
        Dim data As PeldaLinHelper = Db.Connect()
        ' A pool of one: a failed call that kept its connection leaves none for the next call.
        Dim cs As String = data.GetConnectionString & "Max Pool Size=1;Connection Timeout=3;"
        Dim failures() As Func(Of Boolean) = {
            Function() data.ExecuteScalar(cs, "SELECT nothing FROM nowhere") Is Nothing,
            Function() data.ExecuteCommand(cs, "NoSuchRoutine") Is Nothing,
            Function() Not data.ExecuteBinaryInsert(cs, "INSERT INTO nowhere (x) VALUES (@x)", "@x", New Byte() {1})}
        ' After each failing call, SELECT 1 runs on the same one-connection pool. If the failure
        ' had kept its connection, that call would wait out the 3-second timeout and fail; ?.
        ' keeps a Nothing result from throwing.
        For Each fails In failures
            Assert.True(fails())
            Assert.Equal("1", data.ExecuteScalar(cs, "SELECT 1")?.ToString)
        Next
    End Sub

    <Fact>
    Public Sub ExecuteCommandReturnsTheRoutinesValue()
        Dim data As PeldaLinHelper = Db.Connect()
        Dim cs As String = data.GetConnectionString
        ' Dropping the function first means the CREATE below works even if an earlier run left it
        ' behind.
        Assert.True(data.ExecuteNonQuery(cs, "DROP FUNCTION IF EXISTS CountBanks"))
        Assert.True(data.ExecuteNonQuery(cs, "CREATE FUNCTION CountBanks() RETURNS INT READS SQL DATA RETURN (SELECT COUNT(*) + 40 FROM Banks)"))
        Db.Connect("Banks")
        AddBank(data, "B1", "First", "111000025")
        AddBank(data, "B2", "Second", "111000038")
        ' ExecuteCommand calls the named routine and returns its value: two banks plus 40 gives
        ' 42, and an unknown routine gives Nothing.
        Assert.Equal(42, CInt(data.ExecuteCommand(cs, "CountBanks")))
        Assert.Null(data.ExecuteCommand(cs, "NoSuchRoutine"))
    End Sub

    <Fact>
    Public Sub BinaryInsertKeepsTheBytes()
        Dim data As PeldaLinHelper = Db.Connect("CustomerDocuments")
        Dim cs As String = data.GetConnectionString
        ' Zero bytes at both ends and a 255 check that the bytes go in as a parameter and come
        ' back unaltered.
        Dim bytes() As Byte = {0, 1, 2, 255, 39, 92, 0}
        Assert.True(data.ExecuteBinaryInsert(cs, "INSERT INTO CustomerDocuments (UID, Image) VALUES ('D1', @Image)", "@Image", bytes), data.LastDataError.GetException.Message)
        Assert.Equal(bytes, CType(data.ExecuteScalar(cs, "SELECT Image FROM CustomerDocuments WHERE UID = 'D1'"), Byte()))
        ' Passing Nothing as the bytes makes ExecuteBinaryInsert return False.
        Assert.False(data.ExecuteBinaryInsert(cs, "INSERT INTO CustomerDocuments (UID, Image) VALUES ('D2', @Image)", "@Image", Nothing))
    End Sub

    <Fact>
    Public Sub UserTablesListTheSchema()
        Dim tables() As String = Db.Connect().GetUserTables()
        For Each table As String In {"Customers", "Transactions", "Checks", "Banks", "SystemOptions"}
            Assert.Contains(table, tables)
        Next
        ' GetUserTables lists the schema's tables but not system objects such as sysobjects.
        Assert.DoesNotContain("sysobjects", tables)
    End Sub

    <Fact>
    Public Sub GetBankReadsOneRowOrNothing()
        Dim data As PeldaLinHelper = Db.Connect("Banks")
        AddBank(data, "B1", "O''Neil Savings", "021000021")
        Dim bank As Bank = New Bank(data).GetBank("B1")
        ' The doubled quote in the SQL literal is stored as a single apostrophe.
        Assert.Equal("O'Neil Savings", bank.BankName)
        Assert.Equal("78701", bank.ZipCode)
        Assert.Equal("021000021", bank.RoutingNo)
        Assert.Equal(25.5, bank.NSFCharge)
        ' An ID made of quotes and an OR clause matches no row, so GetBank returns Nothing.
        Assert.Null(New Bank(data).GetBank("' OR '1'='1"))
    End Sub
End Class
