Imports PeldaLin
Imports ZaldaLia

Public Class DrawerTests
    ''' <summary>
    ''' Opens a drawer at location L1, with 200 in funds unless given, through CreateDrawer.
    ''' </summary>
    Private Shared Function Open(ByVal data As PeldaLinHelper, ByVal number As Integer, ByVal user As String, ByVal opened As Date, Optional ByVal funds As Double = 200) As Drawer
        Dim d As New Drawer(data) With {.LocationID = "L1", .UserID = user, .DrawerNumber = number, .CurrentFunds = funds, .DateOpened = opened}
        d.CreateDrawer()
        Return d
    End Function

    Private Shared Function Count(ByVal data As PeldaLinHelper) As Integer
        ' Counts the Drawer rows straight from the table, so refused creates can be checked.
        Return CInt(data.ExecuteDataset(data.GetConnectionString, "SELECT COUNT(*) FROM Drawer").Tables(0).Rows(0)(0))
    End Function

    <Fact>
    Public Sub CreatesADrawerWithFundsAndGetsIt()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        Dim opened As Date = Now
        Dim d = Open(data, 2, "U1", opened)
        Dim got = New Drawer(data).GetDrawer(d.DrawerID)
        ' DateOpened is compared as text, which drops fractions of a second. An open drawer's
        ' DateClosed is the empty Date.
        Assert.Equal(New Object() {2, opened.ToString, "U1", "L1", Drawer.eDrawerStatus.Opened, New Date}, New Object() {got.DrawerNumber, got.DateOpened.ToString, got.UserID, got.LocationID, got.DrawerStatus, got.DateClosed})
        ' CreateDrawer writes one OpeningBalance entry carrying CurrentFunds, here 200.
        Dim entry = got.DrawerEntries.Single()
        Assert.Equal(New Object() {200.0, DrawerEntries.eEntryType.OpeningBalance}, New Object() {entry.EntryAmount, entry.EntryType})
        ' A drawer can also be found by opening date and number; number 3 does not exist.
        Assert.Equal(d.DrawerID, New Drawer(data).GetDrawer(opened, 2).DrawerID)
        Assert.Null(New Drawer(data).GetDrawer(opened, 3))
        Assert.Null(New Drawer(data).GetDrawer("none"))
    End Sub

    <Fact>
    Public Sub RefusesTheSameDrawerAgainAndADrawerWithNoAmount()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        Dim d = Open(data, 1, "U1", Now)
        ' Reopening number 1 with the same DateOpened throws ApplicationException. Zero funds
        ' throws Exception. Neither adds a row, so the count stays 1.
        Assert.Throws(Of ApplicationException)(Function() Open(data, 1, "U2", d.DateOpened))
        Dim ex = Assert.Throws(Of Exception)(Function() Open(data, 2, "U1", Now, 0))
        Assert.StartsWith("You must specify", ex.Message)
        Assert.Equal(1, Count(data))
        ' A different number on the same date is allowed, giving two rows.
        Open(data, 2, "U1", d.DateOpened)
        Assert.Equal(2, Count(data))
    End Sub

    <Fact>
    Public Sub GetsAUsersOpenDrawerForADay()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        Open(data, 1, "U1", Now.AddDays(-1))
        Dim d = Open(data, 2, "U1", Now)
        ' Yesterday's drawer is skipped. Both Now and Today find today's, so the lookup compares
        ' days. After CloseDrawer the user has no open drawer.
        Assert.Equal(d.DrawerID, New Drawer(data).GetUserDrawer(Now, "U1").DrawerID)
        Assert.Equal(d.DrawerID, New Drawer(data).GetUserDrawer(Today, "U1").DrawerID)
        Assert.Null(New Drawer(data).GetUserDrawer(Now, "U2"))
        d.CloseDrawer()
        Assert.Null(New Drawer(data).GetUserDrawer(Now, "U1"))
    End Sub

    <Fact>
    Public Sub ClosesAndOpensADrawer()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        Dim d = Open(data, 1, "U1", Now)
        d.CloseDrawer()
        Dim got = New Drawer(data).GetDrawer(d.DrawerID)
        Assert.Equal(Drawer.eDrawerStatus.Closed, got.DrawerStatus)
        Assert.InRange(got.DateClosed, Now.AddMinutes(-1), Now.AddMinutes(1))
        d.OpenDrawer()
        got = New Drawer(data).GetDrawer(d.DrawerID)
        Assert.Equal(New Object() {Drawer.eDrawerStatus.Opened, New Date}, New Object() {got.DrawerStatus, got.DateClosed})
    End Sub

    <Fact>
    Public Sub ClosesEarlierDrawersAndListsTodaysInUse()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        ' With no drawers, GetDrawersInUse returns Nothing.
        Assert.Null(New Drawer(data).GetDrawersInUse())
        Dim old = Open(data, 1, "U1", Now.AddDays(-1))
        ' Number 1 can be reused on a different day.
        Dim today1 = Open(data, 1, "U1", Now)
        Dim today2 = Open(data, 2, "U2", Today)
        ' Called on any instance, CloseAllDrawersBeforeToday closes the earlier day's drawer and
        ' leaves today's open.
        old.CloseAllDrawersBeforeToday()
        Assert.Equal(Drawer.eDrawerStatus.Closed, New Drawer(data).GetDrawer(old.DrawerID).DrawerStatus)
        Assert.Equal(Drawer.eDrawerStatus.Opened, New Drawer(data).GetDrawer(today1.DrawerID).DrawerStatus)
        Dim inUse = New Drawer(data).GetDrawersInUse()
        ' Both lists are sorted by ID because GetDrawersInUse sets no order.
        Assert.Equal({today1.DrawerID, today2.DrawerID}.OrderBy(Function(s) s), inUse.Select(Function(x) x.DrawerID).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub AddsToAndDeductsFromADrawerAndGivesItsBalances()
        Dim data = Db.Connect("Drawer", "DrawerEntries")
        Dim d = Open(data, 1, "U1", Now)
        d.TransactionID = "T9"
        d.AddToDrawer(50, Drawer.eEntryType.NewTransaction, "in")
        d.DeductFromDrawer(80, Drawer.eEntryType.Manual, "out")
        Assert.Equal(200.0, d.GetDrawerOpeningBalance())
        ' 200 opening funds, plus 50, minus 80, gives 170. The deduction is stored as a negative
        ' amount.
        Assert.Equal(170.0, d.GetDrawerBalance())
        Dim out = New Drawer(data).GetDrawer(d.DrawerID).DrawerEntries.Single(Function(e) e.Memo = "out")
        Assert.Equal(New Object() {-80.0, "T9", DrawerEntries.eEntryType.Manual}, New Object() {out.EntryAmount, out.TransactionID, out.EntryType})
        ' A drawer with no entries reads -1.
        Assert.Equal(New Object() {-1.0, -1.0}, New Object() {New Drawer(data).GetDrawerOpeningBalance(), New Drawer(data).GetDrawerBalance()})
    End Sub
End Class
