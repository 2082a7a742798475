Imports PeldaLin
Imports ZaldaLia

Public Class DrawerEntriesTests
    ''' <summary>
    ''' Adds a Manual entry with transaction "T1" for the given drawer and amount.
    ''' </summary>
    Private Shared Function Add(ByVal data As PeldaLinHelper, ByVal drawerID As String, ByVal amount As Double, ByVal memo As String) As DrawerEntries
        Dim entry As New DrawerEntries(data) With {.DrawerID = drawerID, .EntryAmount = amount, .EntryType = DrawerEntries.eEntryType.Manual, .TransactionID = "T1", .Memo = memo}
        entry.AddNew()
        Return entry
    End Function

    <Fact>
    Public Sub AddsListsAndRemovesEntries()
        Dim data = Db.Connect("DrawerEntries")
        Dim stamp As New Date(2026, 3, 4, 15, 30, 0)
        Dim first As New DrawerEntries(data) With {.DrawerID = "D1", .EntryDate = stamp, .EntryAmount = 25.5, .EntryType = DrawerEntries.eEntryType.OpeningBalance, .TransactionID = "T0", .Memo = "it's open"}
        Db.UnderCommaCulture(Sub() first.AddNew())
        Dim second = Add(data, "D1", -10, "out")
        Add(data, "D2", 5, "other")
        ' Entries are fetched by drawer ID, so D2's entry is left out.
        Dim entries = New DrawerEntries(data).GetDrawerEntries("D1")
        Assert.Equal(2, entries.Length)
        Dim got = entries.Single(Function(e) e.UID = first.UID)
        Assert.Equal(New Object() {"D1", stamp, 25.5, DrawerEntries.eEntryType.OpeningBalance, "T0", "it's open"}, New Object() {got.DrawerID, got.EntryDate, got.EntryAmount, got.EntryType, got.TransactionID, got.Memo})

        second.Remove()
        Assert.Equal(first.UID, New DrawerEntries(data).GetDrawerEntries("D1").Single().UID)
        Dim all As New DrawerEntries(data) With {.DrawerID = "D1"}
        all.RemoveAll()
        ' A drawer with no entries gives Nothing, not an empty array.
        Assert.Null(New DrawerEntries(data).GetDrawerEntries("D1"))
        Assert.Single(New DrawerEntries(data).GetDrawerEntries("D2"))
    End Sub

    <Fact>
    Public Sub RefusesAZeroAmount()
        Dim data = Db.Connect("DrawerEntries")
        Dim ex = Assert.Throws(Of Exception)(Sub() Add(data, "D1", 0, "none"))
        Assert.Equal("You must specify a valid entry amount", ex.Message)
        Assert.Null(New DrawerEntries(data).GetDrawerEntries("D1"))
    End Sub
End Class
