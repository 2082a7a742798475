Imports PeldaLin
Imports ZaldaLia

Public Class OtherChargesTests
    ''' <summary>
    ''' The description is the name plus " it", so "Fax" gives "Fax it".
    ''' </summary>
    Private Shared Function Add(ByVal data As PeldaLinHelper, ByVal transactionID As String, ByVal name As String, ByVal quantity As Integer, ByVal price As Double) As OtherCharges
        Dim charge As New OtherCharges(data) With {.TransactionID = transactionID, .ItemName = name, .ItemDescription = name & " it", .Quantity = quantity, .PriceEach = price}
        charge.AddNew()
        Return charge
    End Function

    <Fact>
    Public Sub AddsGetsListsAndTotalsATransactionsCharges()
        Dim data = Db.Connect("OtherCharges")
        Dim fax = Add(data, "T1", "Fax", 2, 1.5)
        Add(data, "T1", "Copy", 1, 4)
        ' The stamp charge is added inside UnderCommaCulture; the T2 total of 5.0, which is 10
        ' times 0.5, shows its price read back intact.
        Db.UnderCommaCulture(Sub() Add(data, "T2", "Stamp", 10, 0.5))
        Dim got = New OtherCharges(data).GetOtherCharge(fax.UID)
        Assert.Equal(New Object() {fax.UID, "T1", "Fax", "Fax it", 2, 1.5}, New Object() {got.UID, got.TransactionID, got.ItemName, got.ItemDescription, got.Quantity, got.PriceEach})
        Assert.Null(New OtherCharges(data).GetOtherCharge("none"))
        ' The names are sorted before comparing because the order GetOtherCharges returns is not
        ' asserted.
        Assert.Equal({"Copy", "Fax"}, New OtherCharges(data).GetOtherCharges("T1").Select(Function(c) c.ItemName).OrderBy(Function(n) n))
        Assert.Empty(New OtherCharges(data).GetOtherCharges("none"))
        ' The total is the sum of quantity times price: for T1 that is 2 × 1.5 + 1 × 4 = 7, and a
        ' transaction with no charges gives 0.
        Assert.Equal(7.0, New OtherCharges(data) With {.TransactionID = "T1"}.GetOtherChargesTotal())
        Assert.Equal(5.0, New OtherCharges(data) With {.TransactionID = "T2"}.GetOtherChargesTotal())
        Assert.Equal(0.0, New OtherCharges(data) With {.TransactionID = "none"}.GetOtherChargesTotal())
    End Sub

    <Fact>
    Public Sub UpdatesAndDeletesTheChargeGiven()
        Dim data = Db.Connect("OtherCharges")
        Dim fax = Add(data, "T1", "Fax", 2, 1.5)
        Dim copy = Add(data, "T1", "Copy", 1, 4)
        ' The helper instance holds no charge of its own; Update and Delete act on the charge
        ' passed in.
        Dim helper As New OtherCharges(data)
        fax.Quantity = 3 : fax.ItemName = "Fax page" : fax.PriceEach = 1.75
        Db.UnderCommaCulture(Sub() helper.Update(fax))
        Dim got = helper.GetOtherCharge(fax.UID)
        Assert.Equal(New Object() {"Fax page", 3, 1.75}, New Object() {got.ItemName, got.Quantity, got.PriceEach})
        ' The other charge of T1 is unchanged, so Update writes only the row with the given
        ' charge's UID.
        Assert.Equal("Copy", helper.GetOtherCharge(copy.UID).ItemName)

        helper.Delete(got)
        Assert.Null(helper.GetOtherCharge(fax.UID))
        ' One charge is left for T1 after the delete.
        Assert.Single(helper.GetOtherCharges("T1"))
        ' Added again under the UID it had.
        got.AddNew(True)
        Assert.Equal("Fax page", helper.GetOtherCharge(fax.UID).ItemName)
    End Sub
End Class
