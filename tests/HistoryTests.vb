Imports PeldaLin
Imports ZaldaLia

Public Class HistoryTests
    <Fact>
    Public Sub FindReturnsTheTransactionsOfTheHeldCustomerCompanyOrBank()
        Dim data As PeldaLinHelper = Db.Connect(TransactionTests.Tables)
        Dim ann As Customer = TransactionTests.NewCustomer(data, "Ann")
        Dim bob As Customer = TransactionTests.NewCustomer(data, "Bob")
        Dim acme As Company = TransactionTests.NewCompany(data, "Acme")
        TransactionTests.NewTrans(data, "A", ann, acme, TransactionTests.NewAccount(data, ann, "First Bank", "555"), TransactionTests.NewCheck(data, 1001, 100))
        TransactionTests.NewTrans(data, "B", bob, acme, TransactionTests.NewAccount(data, bob, "Other Bank", "777"), TransactionTests.NewCheck(data, 1002, 200))
        ' The third transaction has no company and no bank account, and the checks below expect
        ' Nothing in both of those fields.
        TransactionTests.NewTrans(data, "C", bob, Nothing, Nothing, TransactionTests.NewCheck(data, 1003, 300))
        Dim history As New History(data)
        Dim checkNumbers = Function() String.Join(",", history.Find().Select(Function(t) t.Check.CheckNo))
        ' With no customer, company or bank set, Find returns no transactions at all, so History
        ' only matches through one of those filters.
        Assert.Equal("", checkNumbers())
        history.Customer = bob
        ' The customer filter returns that customer's transactions with checks 1002 and 1003, in
        ' that order.
        Assert.Equal("1002,1003", checkNumbers())
        history.Customer = Nothing
        history.Company = acme
        Assert.Equal("1001,1002", checkNumbers())
        history.Company = Nothing
        history.Bank = New Bank(data).GetBank("First Bank")
        ' Filtering by the bank leaves only the transaction drawn on that bank's account, and Find
        ' fills in its linked customer, company, bank and check, including the check image.
        Dim found As Transaction = history.Find().Single()
        Assert.Equal({"Ann", "Acme", "First Bank", "1001", "ann"}, {found.Customer.FirstName, found.Company.CompanyName, found.Bank.BankName, found.Check.CheckNo, found.UserName})
        Assert.NotNull(found.Check.CheckImageS1)
        history.Bank = Nothing
        history.Customer = bob
        ' Index 1 is the customer's second transaction, which relies on Find keeping the
        ' 1002-then-1003 order seen above.
        Dim last As Transaction = history.Find()(1)
        Assert.Equal({"Bob", "1003"}, {last.Customer.FirstName, last.Check.CheckNo})
        Assert.Null(last.Company)
        Assert.Null(last.Bank)
    End Sub
End Class
