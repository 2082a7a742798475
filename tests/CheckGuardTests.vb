Imports CheckGuardAPI.CheckGuard1

''' <summary>
''' The service's data classes go through XmlSerializer and come back equal, in the service's namespace.
''' </summary>
Public Class CheckGuardTests
    ''' <summary>
    ''' Serializes with an XmlSerializer built for T, hands the XML text back through xml so callers
    ''' can check it, and then deserializes that same text with the same serializer. A member the
    ''' serializer does not write comes back at its default value, and the equality asserts then
    ''' fail.
    ''' </summary>
    Private Shared Function RoundTrip(Of T)(ByVal value As T, ByRef xml As String) As T
        Dim ser As New XmlSerializer(GetType(T))
        Dim sw As New StringWriter
        ser.Serialize(sw, value)
        xml = sw.ToString
        Return CType(ser.Deserialize(New StringReader(xml)), T)
    End Function

    <Fact>
    Public Sub LocationKeepsBaseFieldsPhoneAndEnums()
        Dim loc As New CheckGuardAPI.CheckGuard1.Location
        loc.CompanyName = "Corner Cash"
        loc.City = "Austin"
        ' Phone is assigned through without first being created, so a new Location must already
        ' hold a Phone object; the read-back assert needs the deserialized object to hold one as
        ' well.
        loc.Phone.PhoneNumber = "512-555-0100"
        loc.ServiceURL = "http://localhost/service"
        loc.CheckGuardMode = ZaldaLia.Location.CheckGuardModes.RealTime
        loc.BusinessType = ZaldaLia.Location.BusinessTypes.Corporation
        loc.DrawerCount = 3
        Dim xml As String = ""
        Dim back As CheckGuardAPI.CheckGuard1.Location = RoundTrip(loc, xml)
        ' Checks that the service's XML namespace is present in the text. A change to the type's
        ' namespace settings fails here even if every value still round-trips.
        Assert.Contains("http://cyviniainc.com/CheckGuard", xml)
        Assert.Equal("Corner Cash", back.CompanyName)
        Assert.Equal("Austin", back.City)
        Assert.Equal("512-555-0100", back.Phone.PhoneNumber)
        Assert.Equal("http://localhost/service", back.ServiceURL)
        Assert.Equal(ZaldaLia.Location.CheckGuardModes.RealTime, back.CheckGuardMode)
        Assert.Equal(ZaldaLia.Location.BusinessTypes.Corporation, back.BusinessType)
        Assert.Equal(3, back.DrawerCount)
    End Sub

    <Fact>
    Public Sub CheckRecordComesBackEqual()
        Dim rec As New CheckRecord
        rec.CheckUID = "c1"
        rec.CheckNo = 1001
        rec.CheckDate = New Date(2026, 12, 1)
        rec.CheckAmount = 125.5
        rec.RoutingNo = "021000021"
        rec.CurrentStatus = StatusTypes.BadCheck
        Dim xml As String = ""
        Dim back As CheckRecord = RoundTrip(rec, xml)
        Assert.Contains("http://cyviniainc.com/CheckGuard", xml)
        Assert.Equal(1001L, back.CheckNo)
        Assert.Equal(New Date(2026, 12, 1), back.CheckDate)
        ' 125.5 is 251/2, which a Double holds exactly, so exact equality is sound here; 10.25
        ' below is 41/4 and works the same way.
        Assert.Equal(125.5, back.CheckAmount)
        Assert.Equal("021000021", back.RoutingNo)
        Assert.Equal(StatusTypes.BadCheck, back.CurrentStatus)
    End Sub

    <Fact>
    Public Sub IdentityAndAccountResultsComeBackEqual()
        Dim res As New IDResults
        res.TransactionID = "T-9"
        res.Level1ModelScore = 42
        ' These values build a nested graph: one child object, an array of SSNDetail and an array
        ' of Questions, each question holding an Answers object with a Boolean. The (0) indexing
        ' in the asserts needs each array to come back with its element.
        res.DLDetails = New DLDetail With {.LastName = "Doe", .ZipCode = "02134"}
        res.SSNDetails = New SSNDetail() {New SSNDetail With {.FirstName = "Jane", .DOBMatch = 1}}
        res.SecurityQuestions = New Questions() {New Questions With {.Question = "Street?", .Answers = New Answers With {.AnswerNumber = 2, .Answer = "Elm", .IsCorrect = True}}}
        Dim xml As String = ""
        Dim back As IDResults = RoundTrip(res, xml)
        Assert.Equal("T-9", back.TransactionID)
        Assert.Equal(42, back.Level1ModelScore)
        Assert.Equal("02134", back.DLDetails.ZipCode)
        Assert.Equal(1, back.SSNDetails(0).DOBMatch)
        Assert.Equal("Elm", back.SecurityQuestions(0).Answers.Answer)
        Assert.True(back.SecurityQuestions(0).Answers.IsCorrect)

        Dim acct As New sAccountStatus With {.AccountType = eAccountType.Regular_Plus_Service, .CurrentBalance = 10.25, .ExpireDate = New Date(2027, 1, 31)}
        ' RoundTrip overwrites xml on each call, so the Contains check below sees only the account
        ' status XML.
        Dim backAcct As sAccountStatus = RoundTrip(acct, xml)
        ' XmlSerializer writes enum values by member name, so renaming this enum member changes
        ' the XML the service exchanges.
        Assert.Contains("Regular_Plus_Service", xml)
        Assert.Equal(eAccountType.Regular_Plus_Service, backAcct.AccountType)
        Assert.Equal(10.25, backAcct.CurrentBalance)
        Assert.Equal(New Date(2027, 1, 31), backAcct.ExpireDate)

        ' BankNSFCharge is a string, so "25" must come back as the same text.
        Dim info As New sInfoData With {.CompanyExists = True, .CompanyName = "Acme", .BankNSFCharge = "25"}
        Dim backInfo As sInfoData = RoundTrip(info, xml)
        Assert.True(backInfo.CompanyExists)
        Assert.Equal("Acme", backInfo.CompanyName)
        Assert.Equal("25", backInfo.BankNSFCharge)
    End Sub
End Class
