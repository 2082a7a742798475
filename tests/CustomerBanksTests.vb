Imports PeldaLin
Imports ZaldaLia

Public Class CustomerBanksTests
    ''' <summary>
    ''' Shared UIDs of the two companies. Each Fixture call overwrites them, so a test must call
    ''' Fixture before reading them.
    ''' </summary>
    Private Shared Acme, Zeta As String

    ' Customers C1 (Amy Zed) and C2 (Bob, no last name), banks B1 (Zion) and B2 (Apex), companies
    ' Acme and Zeta; accounts 1001 (C1, Acme, maker Zeta, B1), 1002 (C2, Zeta, maker Acme, B2) and
    ' 1003 (C1, Zeta, maker Zeta, B2), the last one soft-deleted.
    Private Shared Function Fixture() As PeldaLinHelper
        Dim data As PeldaLinHelper = Db.Connect("CustBanks", "Banks", "Customers", "Company")
        For Each sql As String In {"INSERT INTO Customers (CustomerID, CustomerFirst, CustomerLast) VALUES ('C1','Amy','Zed'),('C2','Bob','')",
                                   "INSERT INTO Banks (BankID, BankName, RoutingNo) VALUES ('B1','Zion Bank','111000025'),('B2','Apex Bank','222000025')"}
            ' Customers and banks are inserted with plain SQL, and each insert must report success
            ' before the accounts refer to them.
            Assert.True(data.ExecuteNonQuery(data.GetConnectionString, sql))
        Next
        Dim c As New Company(data) With {.CompanyName = "Acme"}
        c.AddNew()
        Acme = c.UID
        c = New Company(data) With {.CompanyName = "Zeta"}
        c.AddNew()
        Zeta = c.UID
        Account(data, "C1", Acme, Zeta, "B1", "1001")
        Account(data, "C2", Zeta, Acme, "B2", "1002")
        ' The third account is deleted right after it is added, which gives the tests an inactive
        ' account.
        Account(data, "C1", Zeta, Zeta, "B2", "1003").Delete()
        Return data
    End Function

    Private Shared Function Account(ByVal data As PeldaLinHelper, ByVal customer As String, ByVal company As String, ByVal maker As String, ByVal bank As String, ByVal number As String) As CustomerBanks
        ' The memo "m" plus the number lets asserts tell which account came back.
        Dim a As New CustomerBanks(data) With {.CustomerID = customer, .CompanyID = company, .MakerID = maker, .BankID = bank, .AccountNumber = number, .Memo = "m" & number}
        a.AddNew()
        Return a
    End Function

    ' Account numbers (sorted when the query has no order) and, for ordered finds, the sort labels.
    Private Shared Function Numbers(ByVal found() As CustomerBanks, Optional ByVal sorted As Boolean = True) As String
        ' Sorting makes the result independent of database order. Ordered finds pass False to keep
        ' the order returned.
        Dim list = found.Select(Function(a) a.AccountNumber)
        Return String.Join(",", If(sorted, list.OrderBy(Function(n) n), list))
    End Function

    Private Shared Function Labels(ByVal found() As CustomerBanks) As String
        ' Appends each result's OrderByFieldValue, the joined value the rows were sorted by.
        Return Numbers(found, False) & "|" & String.Join(",", found.Select(Function(a) a.OrderByFieldValue))
    End Function

    <Fact>
    Public Sub AddNewGetByUidAndUpdate()
        Dim data As PeldaLinHelper = Fixture()
        Dim a As CustomerBanks = Account(data, "C2", Acme, Zeta, "B1", "2001")
        Assert.Equal(36, a.UID.Length)
        Dim g As CustomerBanks = a.GetCustomerBank(a.UID)
        Assert.Equal(a.UID & "|C2|" & Acme & "|" & Zeta & "|B1|2001|m2001",
                     String.Join("|", g.UID, g.CustomerID, g.CompanyID, g.MakerID, g.BankID, g.AccountNumber, g.Memo))
        ' A new account is ActiveOnly and has LastUsed set to the current day.
        Assert.Equal(CustomerBanks.BankTypes.ActiveOnly, g.BankType)
        Assert.Equal(Date.Today, g.LastUsed.Date)
        g.AccountNumber = "2002"
        g.Memo = "new"
        g.MakerID = Acme
        g.CustomerID = "C1"
        g.Update()
        g = a.GetCustomerBank(a.UID)
        ' Update rewrote the number, memo and maker but left CustomerID as C2, so CustomerID is
        ' not saved by Update.
        Assert.Equal("C2|2002|new|" & Acme, String.Join("|", g.CustomerID, g.AccountNumber, g.Memo, g.MakerID))
        Assert.Null(a.GetCustomerBank("no-such-id"))
    End Sub

    <Fact>
    Public Sub FindByEachIdAndActiveState()
        Dim data As PeldaLinHelper = Fixture()
        ' A default Find returns active accounts only, so the deleted 1003 is left out.
        Assert.Equal("1001,1002", Numbers(New CustomerBanks(data).Find()))
        Assert.Equal("1001", Numbers(New CustomerBanks(data) With {.CustomerID = "C1"}.Find()))
        Assert.Equal("1001", Numbers(New CustomerBanks(data) With {.CompanyID = Acme}.Find()))
        Assert.Equal("1001", Numbers(New CustomerBanks(data) With {.MakerID = Zeta}.Find()))
        Assert.Equal("1002", Numbers(New CustomerBanks(data) With {.BankID = "B2"}.Find()))
        Assert.Equal("1002", Numbers(New CustomerBanks(data) With {.AccountNumber = "1002"}.Find()))
        ' On a query BankType chooses active, inactive or all. On a result it reports that
        ' record's own state.
        Assert.Equal("1003", Numbers(New CustomerBanks(data) With {.BankType = CustomerBanks.BankTypes.InactiveOnly}.Find()))
        Dim inactive() As CustomerBanks = New CustomerBanks(data) With {.CustomerID = "C1", .BankType = CustomerBanks.BankTypes.InactiveOnly}.Find()
        Assert.Equal(CustomerBanks.BankTypes.InactiveOnly, inactive(0).BankType)
        Assert.Equal("1001,1002,1003", Numbers(New CustomerBanks(data) With {.BankType = CustomerBanks.BankTypes.AllBanks}.Find()))
        ' Find(True) adds inactive accounts, so C1 gets both 1001 and 1003.
        Assert.Equal("1001,1003", Numbers(New CustomerBanks(data) With {.CustomerID = "C1"}.Find(True)))
        Assert.Single(New CustomerBanks(data).Find(1))
    End Sub

    <Fact>
    Public Sub FindOrdersByCustomerCompanyMakerAndBank()
        Dim data As PeldaLinHelper = Fixture()
        Dim p As New CustomerBanks(data)
        Dim asc As CustomerBanks.Direction = CustomerBanks.Direction.Ascending
        Dim desc As CustomerBanks.Direction = CustomerBanks.Direction.Descending
        ' For customer order the label is the last name, or the first name when the last name is
        ' empty, and the ascending sort follows those labels.
        Assert.Equal("1002,1001|Bob,Zed", Labels(p.Find(CustomerBanks.OrderByTypes.Customer, asc, False)))
        Assert.Equal("1001,1002|Zed,Bob", Labels(p.Find(CustomerBanks.OrderByTypes.Customer, desc, False)))
        Assert.Equal("1001,1002|Acme,Zeta", Labels(p.Find(CustomerBanks.OrderByTypes.Company, asc, False)))
        Assert.Equal("1002,1001|Zeta,Acme", Labels(p.Find(CustomerBanks.OrderByTypes.Company, desc, False)))
        ' Maker order labels by the maker company's name, so 1002, whose maker comes first
        ' alphabetically, is first.
        Assert.Equal("1002,1001|Acme,Zeta", Labels(p.Find(CustomerBanks.OrderByTypes.Maker, asc, False)))
        Assert.Equal("1002,1001|Apex Bank,Zion Bank", Labels(p.Find(CustomerBanks.OrderByTypes.Bank, asc, False)))
        ' A limit of 5 is above the row count, so both rows still come back.
        Assert.Equal("1001,1002|Zion Bank,Apex Bank", Labels(p.Find(CustomerBanks.OrderByTypes.Bank, desc, False, 5)))
        ' With no order field the sort label is empty.
        Assert.Equal("1001|", Labels(New CustomerBanks(data) With {.CustomerID = "C1"}.Find(CustomerBanks.OrderByTypes.None, asc, False)))
        ' With every account included no condition is left for the joined queries.
        For Each order As CustomerBanks.OrderByTypes In {CustomerBanks.OrderByTypes.Customer, CustomerBanks.OrderByTypes.Company, CustomerBanks.OrderByTypes.Maker, CustomerBanks.OrderByTypes.Bank}
            Assert.Equal("1001,1002,1003", Numbers(p.Find(order, asc, True)))
        Next
    End Sub

    <Fact>
    Public Sub GetByCustomerRoutingAndAccountNumber()
        Dim data As PeldaLinHelper = Fixture()
        Dim p As New CustomerBanks(data)
        ' The lookup matches the customer, the bank's routing number through Banks, and the
        ' account number. Any one mismatch gives Nothing.
        Dim g As CustomerBanks = p.GetCustomerBank("C1", "111000025", "1001")
        Assert.Equal("C1|" & Acme & "|B1|1001|m1001", String.Join("|", g.CustomerID, g.CompanyID, g.BankID, g.AccountNumber, g.Memo))
        Assert.Null(p.GetCustomerBank("C2", "111000025", "1001"))
        Assert.Null(p.GetCustomerBank("C1", "222000025", "1001"))
    End Sub

    <Fact>
    Public Sub SoftDeleteUnDeleteAndHardDelete()
        Dim data As PeldaLinHelper = Fixture()
        Dim a As CustomerBanks = New CustomerBanks(data) With {.AccountNumber = "1001"}.Find()(0)
        ' Delete with no argument soft-deletes, and UnDelete restores. Delete(True) removes the
        ' row, after which UnDelete cannot bring it back.
        a.Delete()
        Assert.Equal(CustomerBanks.BankTypes.InactiveOnly, a.GetCustomerBank(a.UID).BankType)
        a.UnDelete()
        Assert.Equal(CustomerBanks.BankTypes.ActiveOnly, a.GetCustomerBank(a.UID).BankType)
        a.Delete(True)
        Assert.Null(a.GetCustomerBank(a.UID))
        a.UnDelete()
        Assert.Null(a.GetCustomerBank(a.UID))
        ' Only 1001 was removed, so the inactive 1003 is still listed with 1002.
        Assert.Equal("1002,1003", Numbers(New CustomerBanks(data) With {.BankType = CustomerBanks.BankTypes.AllBanks}.Find()))
    End Sub
End Class
