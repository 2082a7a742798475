Imports ZaldaLia

Public Class LocationTests
    ''' <summary>
    ''' The store fills every text field, the phone and fax through their own objects, and an 8-wide
    ''' logo; the apostrophe in the address checks quoting.
    ''' </summary>
    Private Shared Function AddStore(ByVal data As PeldaLin.PeldaLinHelper, ByVal name As String, ByVal corporate As Boolean) As Location
        Dim l As New Location(data) With {.CompanyName = name, .Address1 = "1 O'Hara St", .City = "Austin", .State = "TX", .ZipCode = "78701",
            .Owner1 = "Ann", .Owner2 = "Bob", .Email = "a@b.com", .ServiceURL = "http://svc", .ServiceUserName = "su", .ServicePassword = "sp",
            .StoreNumber = "7", .IsCorporate = corporate, .CompanyLogo = Db.Picture(Color.Red, 8)}
        l.Phone.PhoneNumber = "555-0100"
        l.Fax.PhoneNumber = "555-0101"
        l.AddNew()
        Return l
    End Function

    <Fact>
    Public Sub ExistsAndAddWithOwnUID()
        Dim data = Db.Connect("Location")
        Dim l As New Location(data) With {.UID = "STORE-1", .CompanyName = "Own"}
        Assert.False(l.LocationExists("STORE-1"))
        ' AddNew(True) keeps the UID the caller set instead of assigning a new one, which
        ' LocationExists confirms for "STORE-1".
        l.AddNew(True)
        Assert.True(l.LocationExists("STORE-1"))
        Assert.Equal("Own", l.GetLocation("STORE-1").CompanyName)
    End Sub

    <Fact>
    Public Sub AddWithLogoAndGetOne()
        Dim data = Db.Connect("Location")
        Dim added = AddStore(data, "Main Store", False)
        Dim l = New Location(data).GetLocation(added.UID)
        ' RegistrationCode reads back as "DEMO" even though AddStore never sets it.
        Assert.Equal({"Main Store", "1 O'Hara St", "Austin", "TX", "78701", "555-0100", "555-0101", "Ann", "Bob", "a@b.com", "http://svc", "su", "sp", "7", "DEMO"},
                     {l.CompanyName, l.Address1, l.City, l.State, l.ZipCode, l.Phone.PhoneNumber, l.Fax.PhoneNumber, l.Owner1, l.Owner2, l.Email, l.ServiceURL, l.ServiceUserName, l.ServicePassword, l.StoreNumber, l.RegistrationCode})
        Assert.Equal(8, l.CompanyLogo.Width)
        ' IncludeC21Compliancy comes back True on a location that never set it.
        Assert.True(l.IncludeC21Compliancy)
        ' An unknown UID makes GetLocation return Nothing.
        Assert.Null(New Location(data).GetLocation("missing"))
    End Sub

    <Fact>
    Public Sub UpdateRewritesFieldsAndClearsLogo()
        Dim data = Db.Connect("Location")
        Dim l = AddStore(data, "Old", False)
        l.CompanyName = "New" : l.Phone.PhoneNumber = "555-0199" : l.UseCheckGuard = True : l.CheckGuardMode = Location.CheckGuardModes.RealTime
        l.BusinessType = Location.BusinessTypes.Corporation : l.MelvaLorVersion = Location.MelvaLorVersions.Lite : l.IncludeC21Compliancy = False
        ' BumpCode 5000000000 is above the largest Int32 value of 2147483647, so the round trip
        ' checks a 64-bit field; UseCheck21 is given a negative value.
        l.Check21TestMode = True : l.UseCheck21 = -1 : l.DrawerCount = 3 : l.BumpCode = 5000000000 : l.RegistrationCode = "REG" : l.FinCENTIN = "T1" : l.FinCENTCC = "C1"
        ' Setting the logo to Nothing makes Update clear the stored logo, as the final assertion
        ' expects.
        l.CompanyLogo = Nothing
        l.Update()
        Dim r = l.GetLocation(l.UID)
        Assert.Equal({"New", "555-0199", "REG", "T1", "C1"}, {r.CompanyName, r.Phone.PhoneNumber, r.RegistrationCode, r.FinCENTIN, r.FinCENTCC})
        Assert.True(r.UseCheckGuard AndAlso r.Check21TestMode AndAlso Not r.IncludeC21Compliancy)
        Assert.Equal(Location.CheckGuardModes.RealTime, r.CheckGuardMode)
        Assert.Equal(Location.BusinessTypes.Corporation, r.BusinessType)
        Assert.Equal(Location.MelvaLorVersions.Lite, r.MelvaLorVersion)
        ' CLng lets the three values be compared as one Long array.
        Assert.Equal({-1L, 3L, 5000000000L}, {CLng(r.UseCheck21), CLng(r.DrawerCount), r.BumpCode})
        Assert.Null(r.CompanyLogo)
    End Sub

    <Fact>
    Public Sub DeleteListAllAndCorporate()
        Dim data = Db.Connect("Location")
        Dim finder As New Location(data)
        ' On an empty table GetLocations gives an empty array and GetCorporateLocation gives
        ' Nothing.
        Assert.Empty(finder.GetLocations())
        Assert.Null(finder.GetCorporateLocation())
        Dim branch = AddStore(data, "Branch", False)
        AddStore(data, "Head Office", True)
        Dim all = finder.GetLocations()
        Assert.Equal(2, all.Length)
        ' GetLocations also loads each location's logo, not only its text fields.
        Assert.Equal(8, all(0).CompanyLogo.Width)
        ' GetCorporateLocation returns the location added with IsCorporate True.
        Dim corporate = finder.GetCorporateLocation()
        Assert.True(corporate.IsCorporate)
        Assert.Equal("Head Office", corporate.CompanyName)
        ' After Delete, LocationExists is False for that UID and GetLocations lists only the
        ' corporate store.
        branch.Delete()
        Assert.False(finder.LocationExists(branch.UID))
        Assert.Equal("Head Office", finder.GetLocations().Single().CompanyName)
    End Sub
End Class
