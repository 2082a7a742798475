Imports PeldaLin
Imports ZaldaLia

Public Class CompanyTests
    Private Shared Function AddCompany(ByVal data As PeldaLinHelper, ByVal name As String, ByVal type As Company.CompanyTypes, Optional ByVal active As Boolean = True) As Company
        Dim c As New Company(data) With {.CompanyName = name, .CompanyType = type, .Active = active}
        c.AddNew()
        Return c
    End Function

    Private Shared Function Names(ByVal found() As Company) As String
        Return String.Join(",", found.Select(Function(c) c.CompanyName))
    End Function

    <Fact>
    Public Sub AddNewThenGetCompanyWithAndWithoutImages()
        Dim data As PeldaLinHelper = Db.Connect("Company")
        ' The apostrophe tests quoting on insert. The date fields are strings and must come back
        ' in the same text.
        Dim c As New Company(data) With {.CompanyName = "O'Neil Corp", .Address1 = "1 Main", .Address2 = "Ste 2", .City = "Austin",
            .State = "TX", .ZipCode = "78701", .Phone = "(512)555-1212", .Fax = "(512)555-1313", .SSN = "123456789", .IDNumber = "D123",
            .IDType = "DL", .IssuedBy = "TX", .DLExpireDate = "12/31/2030", .DOB = "1/2/1970", .Sex = Company.Sexes.Female,
            .FeeTable = "Standard", .CompanyType = Company.CompanyTypes.Officer, .DefaultConductor = "Ann", .PicturePath = "p.jpg",
            .AdditionalImage1Path = "a1.jpg", .AdditionalImage2Path = "a2.jpg",
            .Picture = Db.Picture(Color.Red), .AdditionalImage1 = Db.Picture(Color.Green), .AdditionalImage2 = Db.Picture(Color.Blue)}
        c.AddNew()
        ' A UID of 36 characters matches a GUID string in its hyphenated form.
        Assert.Equal(36, c.UID.Length)
        Dim got As Company = c.GetCompany(c.UID)
        Dim bare As Company = c.GetCompanyNoImages(c.UID)
        For Each g As Company In {got, bare}
            Assert.Equal(c.UID, g.UID)
            Assert.Equal("O'Neil Corp|1 Main|Ste 2|Austin|TX|78701|(512)555-1212|(512)555-1313|123456789|D123|DL|TX|12/31/2030|1/2/1970|Standard|Ann",
                String.Join("|", g.CompanyName, g.Address1, g.Address2, g.City, g.State, g.ZipCode, g.Phone, g.Fax, g.SSN, g.IDNumber,
                            g.IDType, g.IssuedBy, g.DLExpireDate, g.DOB, g.FeeTable, g.DefaultConductor))
            Assert.Equal(Company.Sexes.Female, g.Sex)
            Assert.Equal(Company.CompanyTypes.Officer, g.CompanyType)
            Assert.True(g.Active)
            ' AddNew stamps LastUsed with the current day, and both getters return it.
            Assert.Equal(Date.Today, g.LastUsed.Date)
        Next
        Assert.Equal("p.jpg|a1.jpg|a2.jpg", String.Join("|", got.PicturePath, got.AdditionalImage1Path, got.AdditionalImage2Path))
        For Each image As Image In {got.Picture, got.AdditionalImage1, got.AdditionalImage2}
            Assert.Equal(New Size(8, 8), image.Size)
        Next
        Assert.True(bare.Picture Is Nothing AndAlso bare.AdditionalImage1 Is Nothing AndAlso bare.AdditionalImage2 Is Nothing)
        ' Saved from a read without images, the record keeps its images and their paths.
        bare.City = "Dallas"
        ' Neither a record read without images nor a FindNoImages result may blank the stored
        ' images or their paths when saved.
        bare.Update()
        Dim found As Company = New Company(data) With {.CompanyType = Company.CompanyTypes.Officer}.FindNoImages()(0)
        found.Update()
        got = c.GetCompany(c.UID)
        Assert.Equal("Dallas|p.jpg|a1.jpg|a2.jpg", String.Join("|", got.City, got.PicturePath, got.AdditionalImage1Path, got.AdditionalImage2Path))
        ' VehicleTests.Widths returns the widths as objects, so each restored image must still be
        ' 8 pixels wide.
        Assert.Equal(New Object() {8, 8, 8}, VehicleTests.Widths(got.Picture, got.AdditionalImage1, got.AdditionalImage2))
        Assert.Null(c.GetCompany("no-such-id"))
        ' Both an unknown UID and an empty string give Nothing.
        Assert.Null(c.GetCompanyNoImages(""))
    End Sub

    <Fact>
    Public Sub UpdateRewritesFieldsClearsDateOfBirthAndImages()
        Dim data As PeldaLinHelper = Db.Connect("Company")
        Dim c As New Company(data) With {.CompanyName = "Acme", .DOB = "3/4/1980", .CompanyType = Company.CompanyTypes.Officer, .Picture = Db.Picture(Color.Red)}
        c.AddNew()
        Dim g As Company = c.GetCompany(c.UID)
        g.CompanyName = "Acme West"
        g.City = "Dallas"
        ' An empty DOB clears the stored date, and it reads back as "". CompanyType was not
        ' touched and must stay Officer.
        g.DOB = ""
        ' On a full record, Nothing clears the stored picture, and an image set where there was
        ' none gets saved.
        g.Picture = Nothing
        g.AdditionalImage1 = Db.Picture(Color.Green)
        g.Update()
        g = c.GetCompany(c.UID)
        Assert.Equal("Acme West|Dallas|", String.Join("|", g.CompanyName, g.City, g.DOB))
        Assert.Equal(Company.CompanyTypes.Officer, g.CompanyType)
        Assert.Null(g.Picture)
        Assert.Equal(New Size(8, 8), g.AdditionalImage1.Size)
        g.DOB = "5/6/1990"
        g.Active = False
        g.Update()
        g = c.GetCompany(c.UID)
        Assert.Equal("5/6/1990", g.DOB)
        Assert.False(g.Active)
    End Sub

    <Fact>
    Public Sub FindAndFindNoImagesFollowActiveTypeAndCompanyType()
        Dim data As PeldaLinHelper = Db.Connect("Company")
        AddCompany(data, "Bravo", Company.CompanyTypes.Company)
        AddCompany(data, "Alpha", Company.CompanyTypes.Company)
        AddCompany(data, "Gone", Company.CompanyTypes.Company, False)
        AddCompany(data, "Maker", Company.CompanyTypes.CheckMaker)
        AddCompany(data, "Boss", Company.CompanyTypes.Officer)
        Dim p As New Company(data) With {.CompanyType = Company.CompanyTypes.Company}
        ' By default only active companies of the query's type come back, so the inactive one and
        ' the other types are left out.
        Assert.Equal("Alpha,Bravo", Names(p.Find("CompanyName")))
        ' The order field is accepted in brackets and in lower case.
        Assert.Equal("Bravo,Alpha", Names(p.FindNoImages("[companyname]", Company.Direction.Descending)))
        ' The Integer overload caps the result count.
        Assert.Equal(1, p.Find(1).Length)
        p.ActiveType = Company.ActiveTypes.InactiveOnly
        Assert.Equal("Gone", Names(p.Find()))
        Assert.Equal("Gone", Names(p.FindNoImages()))
        p.ActiveType = Company.ActiveTypes.AllCompanies
        Assert.Equal("Alpha,Bravo,Gone", Names(p.FindNoImages("CompanyName")))
        ' CompanyName narrows as a prefix, so "Br" matches one company.
        p.CompanyName = "Br"
        Assert.Equal("Bravo", Names(p.Find()))
        Dim officers() As Company = New Company(data) With {.CompanyType = Company.CompanyTypes.Officer}.Find()
        Assert.Equal("Boss", Names(officers))
        Assert.Equal(Company.CompanyTypes.Officer, officers(0).CompanyType)
        ' A fresh Company's defaults select only the CheckMaker-typed company here.
        Assert.Equal("Maker", Names(New Company(data).FindNoImages()))
        ' An order field with extra SQL is rejected with ArgumentException rather than put into
        ' the query.
        Assert.Throws(Of ArgumentException)(Function() p.Find("CompanyName;DROP"))
    End Sub

    <Fact>
    Public Sub GetOrphanedCompaniesSkipsCompaniesWithBankAccounts()
        Dim data As PeldaLinHelper = Db.Connect("Company", "CustBanks")
        Dim used As Company = AddCompany(data, "Used", Company.CompanyTypes.Company)
        AddCompany(data, "Lonely", Company.CompanyTypes.Officer, False)
        Dim account As New CustomerBanks(data) With {.CompanyID = used.UID, .AccountNumber = "1"}
        account.AddNew()
        ' The company referenced by an account is skipped, and the inactive Officer is still
        ' reported, so neither active state nor type is filtered here.
        Dim orphans() As Company = used.GetOrphanedCompanies()
        Assert.Equal("Lonely", Names(orphans))
        Assert.Equal(Company.CompanyTypes.Officer, orphans(0).CompanyType)
    End Sub

    <Fact>
    Public Sub HasBadChecksLooksForABadCheckTransaction()
        Dim data As PeldaLinHelper = Db.Connect("Company", "Transactions")
        Dim c As Company = AddCompany(data, "Acme", Company.CompanyTypes.Company)
        ' {0} fills both TransID and CurrentStatus, so each status gives its own TransID, "T"
        ' followed by the status number.
        Dim insert As String = "INSERT INTO Transactions (TransID, CompanyID, CurrentStatus, TransDate) VALUES ('T{0}', '" & c.UID & "', {0}, NOW())"
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, String.Format(insert, CInt(Transaction.StatusTypes.Approved))))
        Assert.False(c.HasBadChecks())
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, String.Format(insert, CInt(Transaction.StatusTypes.BadCheck))))
        ' HasBadChecks turns True only once a BadCheck-status transaction exists for the company.
        Assert.True(c.HasBadChecks())
    End Sub

    <Fact>
    Public Sub DeleteInactivatesOrRemoves()
        Dim data As PeldaLinHelper = Db.Connect("Company")
        Dim c As Company = AddCompany(data, "Acme", Company.CompanyTypes.Company)
        Dim other As Company = AddCompany(data, "Other", Company.CompanyTypes.Company)
        ' With one argument Delete only inactivates, so the record is still readable with Active
        ' False. With True it removes the row. It acts on the company passed in, not on the
        ' instance it is called on.
        c.Delete(c)
        Assert.False(c.GetCompany(c.UID).Active)
        other.Delete(c, True)
        Assert.Null(c.GetCompany(c.UID))
        Assert.NotNull(c.GetCompany(other.UID))
    End Sub
End Class
