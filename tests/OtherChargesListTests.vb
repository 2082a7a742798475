Imports PeldaLin
Imports ZaldaLia

Public Class OtherChargesListTests
    ''' <summary>
    ''' Add creates one list item from a name, a description and a default price, and returns it
    ''' with its new UID.
    ''' </summary>
    Private Shared Function Add(ByVal data As PeldaLinHelper, ByVal name As String, ByVal description As String, ByVal price As Double) As OtherChargesList
        Dim item As New OtherChargesList(data) With {.ItemName = name, .ItemDescription = description, .DefaultPrice = price}
        item.AddNew()
        Return item
    End Function

    ''' <summary>
    ''' Names are joined in the order they are returned, so the assertions check the sort order as
    ''' well as the members.
    ''' </summary>
    Private Shared Function Names(ByVal items() As OtherChargesList) As String
        Return String.Join(",", items.Select(Function(i) i.ItemName))
    End Function

    <Fact>
    Public Sub AddsGetsListsUpdatesAndDeletes()
        Dim data = Db.Connect("OtherChargesList")
        Dim fax = Add(data, "Fax", "Fax a page", 1.25)
        Add(data, "Copy", "Copy a page", 0.1)
        Dim got = New OtherChargesList(data).GetOtherCharge(fax.UID)
        Assert.Equal(New Object() {fax.UID, "Fax", "Fax a page", 1.25}, New Object() {got.UID, got.ItemName, got.ItemDescription, got.DefaultPrice})
        Assert.Equal(2, New OtherChargesList(data).GetAllOtherCharges().Length)

        got.ItemName = "Fax page" : got.DefaultPrice = 2
        ' Update takes the item to write as an argument; here the reloaded item passes itself.
        got.Update(got)
        got = New OtherChargesList(data).GetOtherCharge(fax.UID)
        Assert.Equal("Fax page", got.ItemName)
        Assert.Equal(2.0, got.DefaultPrice)
        ' A comma culture still writes the price with a point.
        Dim stamp As OtherChargesList = Nothing
        Db.UnderCommaCulture(Sub() stamp = Add(data, "Stamp", "A stamp", 0.55))
        Assert.Equal(0.55, New OtherChargesList(data).GetOtherCharge(stamp.UID).DefaultPrice)
        stamp.DefaultPrice = 2.75
        Db.UnderCommaCulture(Sub() stamp.Update(stamp))
        Assert.Equal(2.75, New OtherChargesList(data).GetOtherCharge(stamp.UID).DefaultPrice)
        ' The stamp is removed again so the final listing holds only the other two items.
        stamp.Delete(stamp)

        got.Delete(got)
        ' After Delete, GetOtherCharge returns Nothing for that UID, and the listing below shows
        ' only "Copy".
        Assert.Null(New OtherChargesList(data).GetOtherCharge(fax.UID))
        Assert.Equal("Copy", Names(New OtherChargesList(data).GetAllOtherCharges()))
    End Sub

    <Fact>
    Public Sub FindsByExactNameDescriptionPrefixAndPriceAndSorts()
        Dim data = Db.Connect("OtherChargesList")
        Add(data, "Fax", "Fax a page", 1.25)
        Add(data, "Fax2", "Fax abroad", 3)
        Add(data, "Copy", "Copy a page", 1.25)
        ' The name filter is an exact match, so "Fax" does not also return "Fax2".
        Assert.Equal("Fax", Names(New OtherChargesList(data) With {.ItemName = "Fax"}.Find()))
        ' The description filter matches a prefix: "Fax a" matches both fax items but not "Copy a
        ' page", and DefaultPrice descending puts the price of 3 before 1.25.
        Assert.Equal("Fax2,Fax", Names(New OtherChargesList(data) With {.ItemDescription = "Fax a"}.Find("DefaultPrice", OtherChargesList.Direction.Descending)))
        ' A sort column written with spaces around it and in lower case is still accepted.
        Assert.Equal("Copy,Fax", Names(New OtherChargesList(data) With {.DefaultPrice = 1.25}.Find(" itemname ")))
        ' Filters combine: a description starting with "Fax" and a price of 1.25 leave only "Fax".
        Assert.Equal("Fax", Names(New OtherChargesList(data) With {.ItemDescription = "Fax", .DefaultPrice = 1.25}.Find()))
        Db.UnderCommaCulture(Sub() Assert.Equal("Copy,Fax", Names(New OtherChargesList(data) With {.DefaultPrice = 1.25}.Find("ItemName"))))
        Add(data, "Discount", "Ten off", -10)
        ' A negative price works as a filter, while probes with the price left at 0 return items
        ' of every price.
        Assert.Equal("Discount", Names(New OtherChargesList(data) With {.DefaultPrice = -10}.Find()))
        ' With no filters, Find returns all four items, sorted by name.
        Assert.Equal("Copy,Discount,Fax,Fax2", Names(New OtherChargesList(data).Find("ItemName")))
        Assert.Empty(New OtherChargesList(data) With {.ItemName = "Nothing here"}.Find())
        ' A sort string with anything after the column name is refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New OtherChargesList(data).Find("ItemName; DROP TABLE x"))
    End Sub
End Class
