Imports ZaldaLia

Public Class LoanTests
    ''' <summary>
    ''' NewLoan builds the loan number as "LN-" plus the amount and the total repayment as the
    ''' amount plus 15, so an amount of 200 gives "LN-200" and 215. The four images get widths 8 to
    ''' 11 so each can be told apart after a reload.
    ''' </summary>
    Private Shared Function NewLoan(ByVal data As PeldaLin.PeldaLinHelper, ByVal location As String, ByVal customer As String, ByVal amount As Double) As Loan
        Dim l As New Loan(data) With {.LocationID = location, .CustomerUID = customer, .LoanAmount = amount, .LoanNumber = "LN-" & amount, .UserName = "clerk",
            .LoanDate = #3/15/2024 2:30:00 PM#, .EndDate = #3/29/2024#, .LoanFee = "15", .LoanRate = "15%", .APR = 391.07, .InterestCharge = 15, .TotalLoanRepayment = amount + 15, .Notes = "first loan",
            .CheckImageS1Path = "/scans/s1.tif", .CheckImageS2Path = "/scans/s2.tif", .AdditionalImage1Path = "/scans/a1.tif", .AdditionalImage2Path = "/scans/a2.tif"}
        l.CheckImageS1 = Db.Picture(Color.Red, 8)
        l.CheckImageS2 = Db.Picture(Color.Green, 9)
        l.AdditionalImage1 = Db.Picture(Color.Blue, 10)
        l.AdditionalImage2 = Db.Picture(Color.Black, 11)
        l.AddNew()
        Return l
    End Function

    ''' <summary>
    ''' Images are compared by width only; the update test expects Nothing in the place of a cleared
    ''' image.
    ''' </summary>
    Private Shared Function Images(ByVal l As Loan) As Object()
        Return VehicleTests.Widths(l.CheckImageS1, l.CheckImageS2, l.AdditionalImage1, l.AdditionalImage2)
    End Function

    ''' <summary>
    ''' The image paths are read back separately from the image data, so each can change without the
    ''' other.
    ''' </summary>
    Private Shared Function Paths(ByVal l As Loan) As String()
        Return {l.CheckImageS1Path, l.CheckImageS2Path, l.AdditionalImage1Path, l.AdditionalImage2Path}
    End Function

    <Fact>
    Public Sub AddNumbersPerLocationFrom1000WithImages()
        Dim data = Db.Connect("Loans")
        ' Before any loan exists for a location, the next transaction number is 1000.
        Assert.Equal(1000, New Loan(data) With {.LocationID = "L1"}.GetNextTransactionNumber())
        Dim first = NewLoan(data, "L1", "C1", 100)
        Dim second = NewLoan(data, "L1", "C1", 200)
        Dim other = NewLoan(data, "L2", "C1", 300)
        ' Numbering is per location: L1 gets 1000 and then 1001, L2 starts again at 1000, and
        ' after two loans the next number for L1 is 1002.
        Assert.Equal(New Object() {1000, 1001, 1000, 1002}, New Object() {first.TransactionNumber, second.TransactionNumber, other.TransactionNumber, first.GetNextTransactionNumber()})
        Dim got = first.GetLoan(second.UID)
        ' Status comes back as Great and Active as True even though NewLoan sets neither.
        Assert.Equal(New Object() {"L1", 1001, "C1", 200.0, "LN-200", #3/15/2024 2:30:00 PM#, #3/29/2024#, "15%", 391.07, 215.0, "first loan", Loan.StatusCodes.Great, True},
                     New Object() {got.LocationID, got.TransactionNumber, got.CustomerUID, got.LoanAmount, got.LoanNumber, got.LoanDate, got.EndDate, got.LoanRate, got.APR, got.TotalLoanRepayment, got.Notes, got.Status, got.Active})
        Assert.Equal(New Object() {8, 9, 10, 11}, Images(got))
        Assert.Equal({"/scans/s1.tif", "/scans/s2.tif", "/scans/a1.tif", "/scans/a2.tif"}, Paths(got))
        ' An unknown UID makes GetLoan return Nothing.
        Assert.Null(first.GetLoan("no-such-uid"))
    End Sub

    <Fact>
    Public Sub TwoClerksAddingAtOnceGetDifferentNumbers()
        Dim data = Db.Connect("Loans")
        ' Two clerks adding 200 loans between them at one location must together get exactly 1000
        ' through 1199, with no number handed out twice and none skipped.
        Assert.Equal(Enumerable.Range(1000, 200), Db.NumbersOfTwoClerks(Function()
                                                                            Dim l As New Loan(data) With {.LocationID = "L1", .CustomerUID = "C1"}
                                                                            l.AddNew()
                                                                            Return l.TransactionNumber
                                                                        End Function))
    End Sub

    <Fact>
    Public Sub UpdateWritesStatusNotesAndImages()
        Dim data = Db.Connect("Loans")
        Dim l = NewLoan(data, "L1", "C1", 100)
        Dim got = l.GetLoan(l.UID)
        got.Status = Loan.StatusCodes.Poor
        got.Notes = "paid late"
        got.LoanDate = #4/12/2024#
        ' Assigning Nothing to a Date in VB gives Date.MinValue, and that is the value the reload
        ' shows for EndDate.
        got.EndDate = Nothing
        got.AdditionalImage1Path = "/scans/a1-new.tif"
        got.CheckImageS1 = Db.Picture(Color.White, 16)
        ' One image is replaced with a 16-wide picture and another is set to Nothing. The reload
        ' shows 16, 9, 10 and Nothing, so Update rewrites the images and clears a missing one.
        got.AdditionalImage2 = Nothing
        got.BankCheckNo = "2044"
        got.LoanAmount = 150.25
        Db.UnderCommaCulture(Sub() got.Update())
        got = l.GetLoan(l.UID)
        ' TransactionNumber is still 1000 after Update, so updating does not renumber a loan;
        ' LoanAmount 150.25, written inside UnderCommaCulture, reads back exactly.
        Assert.Equal(New Object() {Loan.StatusCodes.Poor, "paid late", #4/12/2024#, Date.MinValue, 1000, "2044", 150.25}, New Object() {got.Status, got.Notes, got.LoanDate, got.EndDate, got.TransactionNumber, got.BankCheckNo, got.LoanAmount})
        Assert.Equal(New Object() {16, 9, 10, Nothing}, Images(got))
        ' Only AdditionalImage1Path changed, and the other three paths keep their stored values.
        Assert.Equal({"/scans/s1.tif", "/scans/s2.tif", "/scans/a1-new.tif", "/scans/a2.tif"}, Paths(got))
    End Sub

    <Fact>
    Public Sub FindFiltersSortsAndLimits()
        Dim data = Db.Connect("Loans")
        NewLoan(data, "L1", "C1", 100)
        NewLoan(data, "L1", "C1", 300)
        NewLoan(data, "L1", "C2", 200)
        Dim title = New Loan(data) With {.LocationID = "L2", .CustomerUID = "C1", .LoanType = Loan.LoanTypes.Title_Loan, .LoanDate = #5/1/2024#, .EndDate = #6/1/2024#}
        title.AddNew()
        Dim amounts = Function(found As Loan()) found.Select(Function(x) x.LoanAmount).ToArray()
        ' A probe that leaves LoanType unset never returns the title loan, although that loan also
        ' belongs to customer C1.
        Assert.Equal({300.0, 100.0}, amounts(New Loan(data) With {.CustomerUID = "C1"}.Find("LoanAmount", Loan.Direction.Descending)))
        ' The third argument caps the rows: the two lowest transaction numbers at L1 belong to the
        ' 100 and 300 loans.
        Assert.Equal({100.0, 300.0}, amounts(New Loan(data) With {.LocationID = "L1"}.Find("TransactionNo", Loan.Direction.Ascending, 2)))
        ' A LoanDate with no time part still matches loans stamped later that same day, and
        ' UserName plus transaction number 1002 narrow the result to the 200 loan.
        Assert.Equal({200.0}, amounts(New Loan(data) With {.LoanDate = #3/15/2024#, .UserName = "clerk", .TransactionNumber = 1002}.Find()))
        Assert.Equal(title.UID, New Loan(data) With {.LoanType = Loan.LoanTypes.Title_Loan}.Find().Single().UID)
        ' A limit of 0 returns every match, which is the three loans made by NewLoan.
        Assert.Equal(3, New Loan(data).Find(0).Length)
    End Sub

    <Fact>
    Public Sub GetLoadsItsLinkedRecords()
        ' GetLoan loads the records a loan links to, so the customer, employer, bank, vehicle and
        ' reference tables are all needed here.
        Dim data = Db.Connect("Loans", "Customers", "CustomerNotes", "Employers", "Banks", "Vehicles", "LoanReferences")
        Dim customer As New Customer(data) With {.FirstName = "Ann", .LastName = "Lee"}
        customer.AddNew()
        Dim coApplicant As New Customer(data) With {.FirstName = "Bob", .LastName = "Lee"}
        coApplicant.AddNew()
        Dim employer As New Employer(data) With {.CompanyName = "Acme"}
        employer.AddNew()
        Dim coEmployer As New Employer(data) With {.CompanyName = "Globex"}
        coEmployer.AddNew()
        ' The bank is inserted directly with SQL so the loan can link to it through BankUID B1.
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, "INSERT INTO Banks (BankID, BankName, RoutingNo) VALUES ('B1', 'First Bank', '021000021')"))
        Dim car = VehicleTests.AddVehicle(data, "VIN1", "Honda", "2019")
        LoanReferenceTests.AddReference(data, customer.UID, "Cid", "Ray")
        LoanReferenceTests.AddReference(data, customer.UID, "Dee", "Ray")
        LoanReferenceTests.AddReference(data, coApplicant.UID, "Eve", "Fox")
        Dim l As New Loan(data) With {.CustomerUID = customer.UID, .CustomerEmployerUID = employer.UID, .CoApplicantUID = coApplicant.UID,
            .CoApplicantEmployerUID = coEmployer.UID, .BankUID = "B1", .VehicleUID = car.UID, .LoanDate = #3/15/2024#}
        l.AddNew()
        Dim got = l.GetLoan(l.UID)
        Assert.Equal(New Object() {"Ann", "Acme", "Bob", "Globex", "First Bank", "VIN1"},
                     New Object() {got.Customer.FirstName, got.CustomerEmployer.CompanyName, got.CoApplicant.FirstName, got.CoApplicantEmployer.CompanyName, got.Bank.BankName, got.Vehicle.VIN})
        ' An EndDate that was never set reads back as Date.MinValue.
        Assert.Equal(New Object() {#3/15/2024#, Date.MinValue}, New Object() {got.LoanDate, got.EndDate})
        ' References are loaded for the main customer only; the co-applicant's reference is left
        ' out.
        Assert.Equal({"Cid", "Dee"}, got.References.Select(Function(r) r.FirstName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub SoftDeleteUndeleteAndHardDelete()
        Dim data = Db.Connect("Loans")
        Dim l = NewLoan(data, "L1", "C1", 100)
        EmployerTests.DeleteCycle(l, Function() l.GetLoan(l.UID), Sub() Assert.Single(New Loan(data).Find()))
        ' After the whole cycle the loan no longer appears in Find, so it ends with the row
        ' removed.
        Assert.Empty(New Loan(data).Find())
    End Sub
End Class
