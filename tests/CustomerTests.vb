Imports PeldaLin
Imports ZaldaLia

Public Class CustomerTests
    ''' <summary>
    ''' Shared with other test classes, it saves a customer by first name, last name and an optional
    ''' SSN.
    ''' </summary>
    Friend Shared Function Add(ByVal data As PeldaLinHelper, ByVal first As String, ByVal last As String, Optional ByVal ssn As String = "") As Customer
        Dim c As New Customer(data) With {.FirstName = first, .LastName = last, .SSN = ssn}
        c.AddNew()
        Return c
    End Function

    Private Shared Function Names(ByVal found As Customer()) As String
        ' First names are joined in result order, so the assertions check sorting.
        Return String.Join(",", found.Select(Function(c) c.FirstName))
    End Function

    <Fact>
    Public Sub AddNewWithPictureAndTwoImages()
        ' Both tables are emptied because a customer is read back together with its notes.
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Dim c As New Customer(data) With {.FirstName = "Ann", .LastName = "O'Neil", .DOB = "3/4/1980", .DLExpireDate = "12/31/2030",
            .Sex = Customer.Sexes.Female, .HomeOwnership = Customer.HomeOwnerships.Rent, .MaxDailyLimit = 250.5, .OFACVerified = True,
            .Picture = Db.Picture(Color.Red, 10), .AdditionalImage1 = Db.Picture(Color.Green, 12), .AdditionalImage2 = Db.Picture(Color.Blue, 14)}
        c.AddNew()
        Dim got = c.GetCustomer(c.UID)
        Assert.Equal("O'Neil", got.LastName)
        ' DOB is stored from text and comes back as text that parses to the same date.
        ' DLExpireDate returns in the same text form under en-US.
        Assert.Equal(#3/4/1980#, CDate(got.DOB))
        Assert.Equal("12/31/2030", got.DLExpireDate)
        Assert.Equal(Customer.Sexes.Female, got.Sex)
        Assert.Equal(Customer.HomeOwnerships.Rent, got.HomeOwnership)
        Assert.Equal(250.5, got.MaxDailyLimit)
        Assert.True(got.OFACVerified AndAlso got.Active)
        ' Each image comes back at its own size, so the three image columns are kept apart.
        Assert.Equal(New Size(10, 10), got.Picture.Size)
        Assert.Equal(New Size(12, 12), got.AdditionalImage1.Size)
        Assert.Equal(New Size(14, 14), got.AdditionalImage2.Size)
    End Sub

    <Fact>
    Public Sub UpdateKeepsStoredImagesWhenLoadedWithoutImages()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Dim c As New Customer(data) With {.FirstName = "Ann", .LastName = "Lee", .DOB = "3/4/1980", .Picture = Db.Picture(Color.Red), .PicturePath = "ann.jpg", .AdditionalImage2Path = "lease.tif"}
        c.AddNew()
        Dim got = c.GetCustomerNoImages(c.UID)
        Assert.Null(got.Picture)
        got.LastName = "Lee-Smith"
        got.DOB = ""
        got.City = "Austin"
        got.MaxDailyLimit = 99.75
        got.AdditionalImage1 = Db.Picture(Color.Green, 9)
        ' The update runs where 99.75 is written "99,75". The amount read back under en-US must
        ' still be 99.75.
        Db.UnderCommaCulture(Sub() got.Update())
        got = c.GetCustomer(c.UID)
        Assert.Equal("Lee-Smith", got.LastName)
        Assert.Equal("Austin|ann.jpg|lease.tif|99.75", String.Join("|", got.City, got.PicturePath, got.AdditionalImage2Path, got.MaxDailyLimit))
        Assert.Null(got.DOB)
        Assert.Equal(New Size(8, 8), got.Picture.Size)
        Assert.Equal(New Size(9, 9), got.AdditionalImage1.Size)
    End Sub

    <Fact>
    Public Sub FindByFiltersSortDirectionInactiveAndTopN()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Add(data, "Bob", "Smith", "100")
        Add(data, "Cal", "Smithers", "200")
        Add(data, "Ann", "Smith", "300")
        Dim dan = Add(data, "Dan", "Jones", "400")
        dan.Delete(dan)
        Dim finder As New Customer(data) With {.LastName = "Smith"}
        ' "Smith" also matches Smithers, so the last-name filter matches partial text. Dan Jones
        ' is left out. First names descending give Cal, Bob, Ann.
        Assert.Equal("Cal,Bob,Ann", Names(finder.Find("CustomerFirst", Customer.Direction.Descending)))
        ' The sort column name is matched case-insensitively, and the fourth argument keeps the
        ' top 2.
        Assert.Equal("Cal,Bob", Names(finder.Find("customerfirst", Customer.Direction.Descending, False, 2)))
        finder.LastName = "!Smith"
        Assert.Empty(finder.Find())
        Assert.Equal("Dan", Names(finder.Find("", Customer.Direction.Ascending, True)))
        finder.LastName = ""
        ' ">=200" compares SSN values and keeps 200 and 300. Sorted by SSN descending, that gives
        ' Ann (300) then Cal (200).
        finder.SSN = ">=200"
        Assert.Equal("Ann,Cal", Names(finder.Find("SSN", Customer.Direction.Descending, False)))
        finder.SSN = "=100"
        Assert.Equal("Bob", Names(finder.Find()))
        ' The sort argument must be a column name alone; a direction word inside it is refused, so
        ' direction comes only from the enum.
        Assert.Throws(Of ArgumentException)(Function() finder.Find("CustomerFirst DESC"))
    End Sub

    <Fact>
    Public Sub FindWithPagingGivesTheSecondPageOfASortedList()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        For Each name In {"Eve", "Bob", "Dan", "Ann", "Cal"}
            Add(data, name, "Lee")
        Next
        Dim finder As New Customer(data) With {.LastName = "Lee"}
        ' Sorted ascending, the rows are Ann, Bob, Cal, Dan, Eve. Page 2 with page size 2 is Cal,
        ' Dan, and RowNumber counts from 1 within the page.
        Dim page = finder.FindWithPaging("CustomerFirst", Customer.Direction.Ascending, False, 2, 2)
        Assert.Equal("Cal,Dan", Names(page))
        Assert.Equal({1, 2}, page.Select(Function(c) c.RowNumber))
        ' Descending gives Eve, Dan, Cal, Bob, Ann, so page 2 of size 2 is Cal, Bob.
        Assert.Equal("Cal,Bob", Names(finder.FindWithPaging("CustomerFirst", Customer.Direction.Descending, False, 2, 2)))
        Assert.Equal("Eve,Dan,Cal,Bob,Ann", Names(finder.FindWithPaging("CustomerFirst", Customer.Direction.Descending)))
        ' A finder with no filters and inactive rows included pages the whole table. Page 1 of
        ' size 2 is Eve, Dan.
        Assert.Equal("Eve,Dan", Names(New Customer(data).FindWithPaging("CustomerFirst", Customer.Direction.Descending, True, 1, 2)))
    End Sub

    <Fact>
    Public Sub FindAndFindWithPagingWithoutImages()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        For Each name In {"Eve", "Bob", "Dan", "Ann", "Cal"}
            Dim c As New Customer(data) With {.FirstName = name, .LastName = "Lee", .Picture = Db.Picture(Color.Red)}
            c.AddNew()
            If name = "Eve" Then c.Delete(c)
        Next
        Dim finder As New Customer(data)
        Dim found = finder.FindNoImages("CustomerFirst", Customer.Direction.Descending)
        ' Eve was soft-deleted, so the default search lists the other four. The no-images variant
        ' leaves Picture Nothing.
        Assert.Equal("Dan,Cal,Bob,Ann", Names(found))
        Assert.Null(found(0).Picture)
        Assert.Equal("Eve,Dan", Names(finder.FindNoImages("CustomerFirst", Customer.Direction.Descending, True, 2)))
        ' With Eve included, the descending list is Eve, Dan, Cal, Bob, Ann, so page 2 of size 2
        ' is Cal, Bob, numbered 1 and 2.
        Dim page = finder.FindNoImagesWithPaging("CustomerFirst", Customer.Direction.Descending, True, 2, 2)
        Assert.Equal("Cal,Bob", Names(page))
        Assert.Equal({1, 2}, page.Select(Function(c) c.RowNumber))
        Assert.Null(page(0).Picture)
        Assert.Equal("Dan,Cal,Bob,Ann", Names(finder.FindNoImagesWithPaging("CustomerFirst", Customer.Direction.Descending)))
        ' Given only a page number, page 1 holds all five rows.
        Assert.Equal("Eve,Dan,Cal,Bob,Ann", Names(finder.FindNoImagesWithPaging("CustomerFirst", Customer.Direction.Descending, True, 1)))
    End Sub

    <Fact>
    Public Sub GetCustomerCarriesItsActiveNotesAndNothingForAnUnknownId()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Dim c = Add(data, "Ann", "Lee")
        For Each words In {"first", "second", "gone"}
            Dim n As New CustomerNotes(data) With {.CustomerUID = c.UID, .Note = words}
            n.AddNew()
            If words = "gone" Then n.Delete(n)
        Next
        Dim got = c.GetCustomer(c.UID)
        ' GetCustomer loads only active notes: two of the three, since "gone" was soft-deleted.
        ' The no-images load does the same.
        Assert.Equal(2, got.CustomerNotes.Length)
        Assert.Equal(2, c.GetCustomerNoImages(c.UID).CustomerNotes.Length)
        Assert.Null(c.GetCustomer("no-such-id"))
        Assert.Null(c.GetCustomerNoImages("no-such-id"))
    End Sub

    <Fact>
    Public Sub SoftDeleteUnDeleteAndHardDelete()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Dim c = Add(data, "Ann", "Lee")
        c.Delete(c)
        Assert.False(c.GetCustomer(c.UID).Active)
        ' An unfiltered Find skips soft-deleted customers, so the only customer is missing.
        Assert.Empty(New Customer(data).Find())
        c.UnDelete(c)
        Assert.True(c.GetCustomer(c.UID).Active)
        c.Delete(c, True)
        Assert.Null(c.GetCustomer(c.UID))
    End Sub

    <Fact>
    Public Sub HasBadChecksAndHasDocuments()
        Dim data = Db.Connect("Customers", "CustomerNotes", "Transactions", "CustomerDocuments")
        Dim c = Add(data, "Ann", "Lee")
        Dim other = Add(data, "Bob", "Lee")
        Dim insert = "INSERT INTO Transactions (TransID, CustomerID, CurrentStatus, TransDate) VALUES (@T, @C, @S, NOW())"
        ' Transactions are written with raw SQL, with the parameters given as name/value pairs.
        ' Ann's is Approved and Bob's is BadCheck.
        data.ExecuteDataset(data.GetConnectionString, insert, "D", 0, 0, "D", "@T", "t1", "@C", c.UID, "@S", CInt(Transaction.StatusTypes.Approved))
        data.ExecuteDataset(data.GetConnectionString, insert, "D", 0, 0, "D", "@T", "t2", "@C", other.UID, "@S", CInt(Transaction.StatusTypes.BadCheck))
        ' Only the BadCheck transaction makes HasBadChecks True; an Approved one does not.
        Assert.False(c.HasBadChecks)
        Assert.True(other.HasBadChecks)
        Assert.False(c.HasDocuments)
        Dim doc As New CustomerDocuments(data) With {.CustomerUID = c.UID, .DocumentName = "lease", .Image = Db.Picture(Color.Gray)}
        doc.AddNew()
        ' HasDocuments turns True once a CustomerDocuments row carries this customer's UID. The
        ' other customer stays False.
        Assert.True(c.HasDocuments)
        Assert.False(other.HasDocuments)
    End Sub

    <Fact>
    Public Sub ClearsPictureIdAndFingerprintImages()
        Dim data = Db.Connect("Customers", "CustomerNotes")
        Dim c As New Customer(data) With {.FirstName = "Ann", .Picture = Db.Picture(Color.Red), .AdditionalImage1 = Db.Picture(Color.Green), .AdditionalImage2 = Db.Picture(Color.Blue)}
        c.AddNew()
        c.DeleteCustomerPicture()
        Dim got = c.GetCustomer(c.UID)
        Assert.Null(got.Picture)
        Assert.NotNull(got.AdditionalImage1)
        c.DeleteCustomerID()
        c.DeleteFingerprintImage()
        got = c.GetCustomer(c.UID)
        Assert.Null(got.AdditionalImage1)
        Assert.Null(got.AdditionalImage2)
    End Sub
End Class
