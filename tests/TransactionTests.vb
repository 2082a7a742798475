Imports PeldaLin
Imports ZaldaLia

Public Class TransactionTests
    ''' <summary>
    ''' The tables each transaction test passes to Db.Connect.
    ''' </summary>
    Friend Shared ReadOnly Tables() As String = {"Transactions", "TransactionNotes", "Checks", "OtherCharges", "Customers", "CustomerNotes", "Company", "CustBanks", "Banks"}

    Friend Shared Function NewCustomer(ByVal data As PeldaLinHelper, ByVal first As String) As Customer
        ' Only the first name varies, so filters tell customers apart by FirstName.
        Dim c As New Customer(data) With {.FirstName = first, .LastName = "Doe"}
        c.AddNew()
        Return c
    End Function

    Friend Shared Function NewCompany(ByVal data As PeldaLinHelper, ByVal name As String) As Company
        Dim c As New Company(data) With {.CompanyName = name}
        c.AddNew()
        Return c
    End Function

    ''' <summary>A bank (plain SQL: Bank has no AddNew) and the customer's account at it.</summary>
    Friend Shared Function NewAccount(ByVal data As PeldaLinHelper, ByVal customer As Customer, ByVal bankName As String, ByVal acct As String) As CustomerBanks
        ' The bank name serves as both BankID and BankName, so the account's BankID = bankName
        ' below links to this row; the insert's result must be True.
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, "INSERT INTO Banks (BankID, BankName, RoutingNo) VALUES ('" & bankName & "','" & bankName & "','021000021')"))
        Dim a As New CustomerBanks(data) With {.CustomerID = customer.UID, .BankID = bankName, .AccountNumber = acct}
        a.AddNew()
        Return a
    End Function

    Friend Shared Function NewCheck(ByVal data As PeldaLinHelper, ByVal no As Integer, ByVal amount As Double) As Check
        ' Amounts are stored as strings, and TotalAmount is the amount less the fixed fee of 2,
        ' e.g. 150.25 gives "148.25"; the image is set before AddNew so a later full load has one
        ' to return.
        Dim c As New Check(data) With {.CheckNo = CStr(no), .TransAmount = CStr(amount), .TransFee = "2", .TotalAmount = CStr(amount - 2), .TransDate = CStr(Now), .Memo = "pay " & no, .LocationID = "L1"}
        c.CheckImageS1 = Db.Picture(Color.Red)
        c.AddNew()
        Return c
    End Function

    ''' <summary>Adds a transaction with the given links and ties the check (if any) to it.</summary>
    Friend Shared Function NewTrans(ByVal data As PeldaLinHelper, ByVal conductor As String, ByVal customer As Customer, ByVal company As Company, ByVal account As CustomerBanks, ByVal chk As Check, Optional ByVal location As String = "L1") As Transaction
        ' UserName is always "ann" and the location defaults to L1.
        Dim t As New Transaction(data) With {.Conductor = conductor, .Customer = customer, .Company = company, .CustomerBanks = account, .Check = chk, .LocationID = location, .UserName = "ann"}
        t.AddNew()
        ' The check is tied back only after AddNew, since TransactionID is read from the added
        ' transaction; the check's Update stores that link.
        If chk IsNot Nothing Then
            chk.TransID = t.TransactionID
            chk.Update()
        End If
        Return t
    End Function

    Private Shared Function Names(ByVal found() As Transaction) As String
        ' Conductors are joined in the order Find returned them, so the expected strings also
        ' check sort order.
        Return String.Join(",", found.Select(Function(t) t.Conductor))
    End Function

    <Fact>
    Public Sub AddNumbersPerLocationFrom1000()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        Dim a As Transaction = NewTrans(data, "A", Nothing, Nothing, Nothing, Nothing)
        Dim b As Transaction = NewTrans(data, "B", Nothing, Nothing, Nothing, Nothing)
        Dim c As Transaction = NewTrans(data, "C", Nothing, Nothing, Nothing, Nothing, "L2")
        ' Numbering is per location: A and B at L1 get 1000 and 1001, while C at L2 starts again
        ' at 1000.
        Assert.Equal({1000, 1001, 1000}, {a.TransactionNumber, b.TransactionNumber, c.TransactionNumber})
        ' The next number at L1 is one past its highest, 1002; L3 has no rows and starts at 1000.
        Assert.Equal(1002, (New Transaction(data) With {.LocationID = "L1"}).GetNextTransactionNumber)
        Assert.Equal(1000, (New Transaction(data) With {.LocationID = "L3"}).GetNextTransactionNumber)
        ' GetTransactionNo maps a TransactionID to its number and gives 0 when no row matches.
        Assert.Equal(1001L, a.GetTransactionNo(b.TransactionID))
        Assert.Equal(0L, a.GetTransactionNo("none"))
    End Sub

    <Fact>
    Public Sub TwoClerksAddingAtOnceGetDifferentNumbers()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        ' Enumerable.Range(1000, 200) is 1000 through 1199, so the numbers from these adds at one
        ' location must equal that exact sequence, none repeated or skipped.
        Assert.Equal(Enumerable.Range(1000, 200), Db.NumbersOfTwoClerks(Function()
                                                                            Dim t As New Transaction(data) With {.LocationID = "L1", .UserName = "clerk"}
                                                                            t.AddNew()
                                                                            Return t.TransactionNumber
                                                                        End Function))
    End Sub

    <Fact>
    Public Sub GetAndGetNoImagesBringEveryLink()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        Dim cust As Customer = NewCustomer(data, "Ann")
        Dim chk As Check = NewCheck(data, 1001, 150.25)
        ' Every link is set, including a Maker and a fractional TotalOtherCharge, so both loaders
        ' can be checked for each one.
        Dim t As New Transaction(data) With {.Conductor = "A", .Customer = cust, .Company = NewCompany(data, "Acme"), .Maker = NewCompany(data, "Maker Co"),
            .CustomerBanks = NewAccount(data, cust, "First Bank", "555"), .Check = chk, .LocationID = "L1", .UserName = "ann", .TotalOtherCharge = 3.5, .DrawerID = "D1", .Printed = Transaction.PrintedStatus.Printed}
        Db.UnderCommaCulture(Sub() t.AddNew())
        ' The charge is added after the transaction because it needs the TransactionID.
        Dim charge As New OtherCharges(data) With {.TransactionID = t.TransactionID, .ItemName = "Stamp", .Quantity = 2, .PriceEach = 1.75}
        charge.AddNew()
        ' Both loaders must give the same links; Bank reads back "First Bank" although only
        ' CustomerBanks was set, TransDate is Today though never set, and the first number at L1
        ' is 1000.
        For Each back As Transaction In {t.GetTransaction(t.TransactionID), t.GetTransactionNoImages(t.TransactionID)}
            Assert.Equal({"Ann", "Acme", "Maker Co", "555", "First Bank", "1001", "Stamp", "ann", "D1", "L1", "A"},
                         {back.Customer.FirstName, back.Company.CompanyName, back.Maker.CompanyName, back.CustomerBanks.AccountNumber, back.Bank.BankName, back.Check.CheckNo, back.OtherCharges(0).ItemName, back.UserName, back.DrawerID, back.LocationID, back.Conductor})
            Assert.Equal(3.5, back.TotalOtherCharge)
            Assert.Equal(Transaction.PrintedStatus.Printed, back.Printed)
            Assert.Equal(1000, back.TransactionNumber)
            Assert.Equal(Today, back.TransDate)
            Assert.False(back.InvalidRecord)
        Next
        ' The loaders differ in images: the full load carries the check image, the no-image load
        ' leaves it Nothing, and both give Nothing for an unknown ID.
        Assert.NotNull(t.GetTransaction(t.TransactionID).Check.CheckImageS1)
        Assert.Null(t.GetTransactionNoImages(t.TransactionID).Check.CheckImageS1)
        Assert.Null(t.GetTransaction("none"))
        Assert.Null(t.GetTransactionNoImages("none"))
    End Sub

    <Fact>
    Public Sub UpdateALoadedTransactionWithoutCompanyAccountOrCheck()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        ' A transaction with only a customer, so Update must cope with no company, account or
        ' check.
        Dim id As String = NewTrans(data, "A", NewCustomer(data, "Ann"), Nothing, Nothing, Nothing).TransactionID
        Dim finder As New Transaction(data)
        Dim loads() As Transaction = {finder.GetTransaction(id), finder.GetTransactionNoImages(id)}
        Assert.Null(loads(1).Maker)
        ' Each load is updated in turn with a different user; a reread must show that user, keep
        ' the customer and keep number 1000, so Update neither renumbers nor drops links.
        For i As Integer = 0 To 1
            Assert.Null(loads(i).CustomerBanks)
            loads(i).CurrentStatus = Transaction.StatusTypes.Approved
            loads(i).UserName = "user" & i
            loads(i).Update()
            Dim back As Transaction = finder.GetTransaction(id)
            Assert.Equal({"user" & i, "Ann", "1000"}, {back.UserName, back.Customer.FirstName, CStr(back.TransactionNumber)})
            Assert.Equal(Transaction.StatusTypes.Approved, back.CurrentStatus)
        Next
    End Sub

    <Fact>
    Public Sub FindByEachFilterWithSort()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        Dim ann As Customer = NewCustomer(data, "Ann")
        Dim bob As Customer = NewCustomer(data, "Bob")
        ' A at L1 has every link and is voided below; B at L2 adds a Maker, drawer D2 and Printed;
        ' C at L1 has only Bob and is 1001.
        Dim a As Transaction = NewTrans(data, "A", ann, NewCompany(data, "Acme"), NewAccount(data, ann, "First Bank", "555"), NewCheck(data, 1001, 100))
        Dim b As New Transaction(data) With {.Conductor = "B", .Customer = bob, .Company = NewCompany(data, "Zeta"), .Maker = NewCompany(data, "Maker Co"), .CustomerBanks = NewAccount(data, bob, "Other Bank", "777"),
            .Check = NewCheck(data, 2002, 200), .LocationID = "L2", .UserName = "bob", .DrawerID = "D2", .Printed = Transaction.PrintedStatus.Printed}
        b.AddNew()
        Dim c As Transaction = NewTrans(data, "C", bob, Nothing, Nothing, Nothing)
        ' C is dated five days back so date filters can separate it from A and B.
        c.TransDate = Today.AddDays(-5)
        c.Update()
        a.Void(a)

        ' Find replaces the query's Customer, Company, ... objects, so each search gets its own query.
        Dim query = Function(setUp As Action(Of Transaction)) As String
                        ' IgnoreDateSearch starts True so only setUp's filter applies; each filter
                        ' must give the same conductors from Find and FindNoImages.
                        Dim q() As Transaction = {New Transaction(data) With {.IgnoreDateSearch = True}, New Transaction(data) With {.IgnoreDateSearch = True}}
                        setUp(q(0))
                        setUp(q(1))
                        Dim result As String = Names(q(0).Find("Transactions.Conductor"))
                        Assert.Equal(result, Names(q(1).FindNoImages("Transactions.Conductor")))
                        Return result
                    End Function
        ' With the date search on and no SearchDate, C, five days old, is left out.
        Assert.Equal("A,B", query(Sub(q) q.IgnoreDateSearch = False))
        ' An empty UserName applies no filter.
        Assert.Equal("A,B,C", query(Sub(q) q.UserName = ""))
        Assert.Equal("C", query(Sub(q) q.SearchDate = "<" & CStr(Today)))
        Assert.Equal("B,C", query(Sub(q) q.Customer.FirstName = "Bob"))
        ' "Ze" finds Zeta and "Maker" finds Maker Co, so company names match on partial text.
        Assert.Equal("B", query(Sub(q) q.Company.CompanyName = "Ze"))
        Assert.Equal("B", query(Sub(q) q.Maker.CompanyName = "Maker"))
        Assert.Equal("A", query(Sub(q) q.CustomerBanks.AccountNumber = "555"))
        Assert.Equal("B", query(Sub(q) q.Bank.BankName = "Other"))
        ' Filters combine: no transaction has both Other Bank and account 555, so nothing matches.
        Assert.Equal("", query(Sub(q)
                                   q.Bank.BankName = "Other"
                                   q.CustomerBanks.AccountNumber = "555"
                               End Sub))
        Assert.Equal("B", query(Sub(q) q.Check.CheckNo = "2002"))
        Assert.Equal("B", query(Sub(q) q.UserName = "bob"))
        Assert.Equal("A", query(Sub(q) q.CurrentStatus = Transaction.StatusTypes.Void))
        ' B and C, whose status was never set, match Cleared.
        Assert.Equal("B,C", query(Sub(q) q.CurrentStatus = Transaction.StatusTypes.Cleared))
        Assert.Equal("B", query(Sub(q) q.DrawerID = "D2"))
        Assert.Equal("B", query(Sub(q) q.Printed = Transaction.PrintedStatus.Printed))
        Assert.Equal("B", query(Sub(q) q.LocationID = "L2"))
        ' A is first at L1 and B first at L2, so both have number 1000.
        Assert.Equal("A,B", query(Sub(q) q.TransactionNumber = 1000))
        Assert.Equal("C,B,A", Names((New Transaction(data) With {.IgnoreDateSearch = True}).Find("Transactions.Conductor", Transaction.Direction.Descending)))
        Dim found() As Transaction = (New Transaction(data) With {.IgnoreDateSearch = True}).Find("Transactions.Conductor")
        Assert.Equal({"Ann", "Acme", "First Bank", "1001"}, {found(0).Customer.FirstName, found(0).Company.CompanyName, found(0).Bank.BankName, found(0).Check.CheckNo})
        ' found(2) is C, which has no account, so both CustomerBanks and Bank come back Nothing.
        Assert.Null(found(2).CustomerBanks)
        Assert.Null(found(2).Bank)
    End Sub

    <Fact>
    Public Sub DeleteTakesItsCheckAndOtherChargesVoidAndNotes()
        Dim data As PeldaLinHelper = Db.Connect(Tables)
        Dim chk As Check = NewCheck(data, 1001, 100)
        Dim t As Transaction = NewTrans(data, "A", NewCustomer(data, "Ann"), Nothing, Nothing, chk)
        Dim keep As Transaction = NewTrans(data, "B", Nothing, Nothing, Nothing, NewCheck(data, 1002, 50))
        Dim finder As New Transaction(data)
        Dim charge As New OtherCharges(data) With {.TransactionID = t.TransactionID, .ItemName = "Stamp", .Quantity = 1, .PriceEach = 1}
        charge.AddNew()
        ' Void marks the transaction passed in, here keep, not the one it is called on.
        t.Void(keep)
        Assert.Equal(Transaction.StatusTypes.Void, finder.GetTransaction(keep.TransactionID).CurrentStatus)
        t.Note = "first"
        t.NoteDate = Now.AddHours(-1)
        t.AddNote()
        t.Note = "it's second"
        t.NoteDate = Now
        t.AddNote()
        ' Notes return oldest first, and the apostrophe is stored as a backtick.
        Assert.Equal({"first", "it`s second"}, t.GetNotes())
        Assert.Empty(keep.GetNotes())
        ' Deleting removes the transaction, its check and its other charges, while keep's check
        ' stays.
        t.Delete(finder.GetTransaction(t.TransactionID))
        Assert.Null(finder.GetTransaction(t.TransactionID))
        Assert.Null(chk.GetCheck(chk.UID))
        Assert.Empty(charge.GetOtherCharges(t.TransactionID))
        Assert.NotNull(finder.GetTransaction(keep.TransactionID).Check)

        ' A sale of other charges only has no check.
        Dim sale As Transaction = NewTrans(data, "C", NewCustomer(data, "Bob"), Nothing, Nothing, Nothing)
        ' The same charge object is re-added under the new transaction to make a second row.
        charge.TransactionID = sale.TransactionID
        charge.AddNew()
        sale.Delete(finder.GetTransaction(sale.TransactionID))
        Assert.Null(finder.GetTransaction(sale.TransactionID))
        Assert.Empty(charge.GetOtherCharges(sale.TransactionID))
    End Sub
End Class
