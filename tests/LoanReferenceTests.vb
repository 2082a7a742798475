Imports ZaldaLia

Public Class LoanReferenceTests
    ''' <summary>
    ''' This helper is Friend Shared so other test classes can attach references to a customer UID;
    ''' the city, phone, relationship and notes are always the same fixed values.
    ''' </summary>
    Friend Shared Function AddReference(ByVal data As PeldaLin.PeldaLinHelper, ByVal referenceUID As String, ByVal first As String, ByVal last As String) As LoanReference
        Dim r As New LoanReference(data) With {.ReferenceUID = referenceUID, .FirstName = first, .LastName = last, .City = "Austin", .HomePhone = "555-0101", .Relationship = "Friend", .Notes = "known 5 years"}
        r.AddNew()
        Return r
    End Function

    <Fact>
    Public Sub AddGetAndUpdate()
        Dim data = Db.Connect("LoanReferences")
        ' The apostrophe in the last name checks that a quote inside a value is stored and read
        ' back intact.
        Dim r = AddReference(data, "C1", "Ann", "O'Neil")
        Dim got = r.GetLoanReference(r.UID)
        ' A newly added reference reads back with Active True even though the helper never sets
        ' it.
        Assert.Equal(New Object() {"C1", "Ann", "O'Neil", "Austin", "555-0101", "Friend", "known 5 years", True},
                     New Object() {got.ReferenceUID, got.FirstName, got.LastName, got.City, got.HomePhone, got.Relationship, got.Notes, got.Active})
        got.CellPhone = "555-0199"
        got.Notes = "updated"
        ' Update is called on the reloaded copy rather than on r, and the next GetLoanReference
        ' shows the new cell phone and notes under the same UID.
        got.Update()
        got = r.GetLoanReference(r.UID)
        Assert.Equal(New Object() {"555-0199", "updated"}, New Object() {got.CellPhone, got.Notes})
        ' An unknown UID gives Nothing here, whereas Fee.GetFee throws for the same case.
        Assert.Null(r.GetLoanReference("no-such-uid"))
    End Sub

    <Fact>
    Public Sub FindFiltersInactiveTopNAndSort()
        Dim data = Db.Connect("LoanReferences")
        AddReference(data, "C1", "Bob", "Smith")
        AddReference(data, "C1", "Ann", "Smith")
        ' The third reference is deleted straight away, so it stays in the table only as an
        ' inactive row.
        AddReference(data, "C2", "Cid", "Jones").Delete()
        Dim probe As New LoanReference(data) With {.ReferenceUID = "C1"}
        ' Both rows share the last name, so the descending order comes from the first names and
        ' puts the second-added reference first.
        Assert.Equal({"Bob", "Ann"}, probe.Find("Last, First", LoanReference.Direction.Descending).Select(Function(x) x.FirstName))
        ' A limit of 1 with ascending first names keeps only the alphabetically first reference.
        Assert.Equal({"Ann"}, probe.Find("First", LoanReference.Direction.Ascending, False, 1).Select(Function(x) x.FirstName))
        Assert.Equal(2, New LoanReference(data).Find().Length)
        ' With the third argument True and a limit of 0, Find counts the deleted reference as
        ' well, giving 3 against the 2 active rows that the default call returns.
        Assert.Equal(3, New LoanReference(data).Find("", LoanReference.Direction.Ascending, True, 0).Length)
        Assert.Throws(Of ArgumentException)(Function() probe.Find("First; DELETE FROM LoanReferences"))
        ' A compound sort string is refused with ArgumentException, while an unknown column name
        ' fails with some other exception.
        Assert.ThrowsAny(Of Exception)(Function() probe.Find("NoSuchColumn"))
    End Sub

    <Fact>
    Public Sub DeleteUndeleteAndPermanentDelete()
        Dim data = Db.Connect("LoanReferences")
        Dim r = AddReference(data, "C1", "Ann", "Lee")
        ' DeleteCycle gets the reference, a way to reload it by UID, and an assertion that a plain
        ' Find lists nothing.
        EmployerTests.DeleteCycle(r, Function() r.GetLoanReference(r.UID), Sub() Assert.Empty(New LoanReference(data).Find()))
    End Sub
End Class
