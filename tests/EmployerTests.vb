Imports ZaldaLia

Public Class EmployerTests
    Private Shared Function AddEmployer(ByVal data As PeldaLin.PeldaLinHelper, ByVal name As String, ByVal city As String) As Employer
        ' Every employer gets the same reference, phone, site, start date, income of 1234.5 and
        ' notes; only name and city vary.
        Dim e As New Employer(data) With {.ReferenceUID = "C1", .CompanyName = name, .City = city, .OfficePhone = "555-0100", .Website = "www.x.com", .StartDate = New Date(2020, 3, 15), .Income = 1234.5, .Notes = "day shift"}
        e.AddNew()
        Return e
    End Function

    <Fact>
    Public Sub AddWithStartDateThenUpdate()
        Dim data = Db.Connect("Employers")
        Dim e = AddEmployer(data, "Acme", "Austin")
        Dim got = e.GetEmployer(e.UID)
        ' StartDate comes back as a date with no time, and a new employer is Active.
        Assert.Equal(New Object() {"Acme", "Austin", "555-0100", "www.x.com", #3/15/2020#, 1234.5, "day shift", True},
                     New Object() {got.CompanyName, got.City, got.OfficePhone, got.Website, got.StartDate, got.Income, got.Notes, got.Active})
        got.City = "Dallas"
        got.StartDate = New Date(2021, 7, 1)
        got.Income = 2000.75
        ' Updating under the comma culture must still store 2000.75.
        Db.UnderCommaCulture(Sub() got.Update())
        got = e.GetEmployer(e.UID)
        Assert.Equal(New Object() {"Dallas", #7/1/2021#, 2000.75}, New Object() {got.City, got.StartDate, got.Income})
        ' An unknown UID gives Nothing.
        Assert.Null(e.GetEmployer("no-such-uid"))
    End Sub

    <Fact>
    Public Sub FindFiltersSortsAndChecksSortColumns()
        Dim data = Db.Connect("Employers")
        AddEmployer(data, "Bravo", "Austin")
        AddEmployer(data, "Alpha", "Austin")
        AddEmployer(data, "Charlie", "Dallas")
        Dim probe As New Employer(data) With {.City = "Aus"}
        ' "Aus" matches both Austin employers, so the city filter matches partial text. Descending
        ' name order gives Bravo, Alpha.
        Assert.Equal({"Bravo", "Alpha"}, probe.Find("CompanyName", Employer.Direction.Descending).Select(Function(x) x.CompanyName))
        ' The sort may list several columns, with brackets and spaces. Keeping the top 1 of the
        ' ascending order leaves Alpha.
        Assert.Equal({"Alpha"}, probe.Find(" [CompanyName], City", Employer.Direction.Ascending, False, 1).Select(Function(x) x.CompanyName))
        ' Find(0) on an unfiltered instance returns all three employers.
        Assert.Equal(3, New Employer(data).Find(0).Length)
        ' A direction word, an unknown column and a trailing comma are each refused with
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() probe.Find("CompanyName DESC"))
        Assert.Throws(Of ArgumentException)(Function() probe.Find("Nope"))
        Assert.Throws(Of ArgumentException)(Function() probe.Find("City,"))
    End Sub

    ' Soft delete (then whileDeleted checks), undelete, then permanent delete, for any of the loan classes.
    Friend Shared Sub DeleteCycle(ByVal item As Object, ByVal reload As Func(Of Object), ByVal whileDeleted As Action)
        ' Because item is typed Object, Delete, UnDelete and Active bind at run time, so any class
        ' that has them can use this cycle.
        item.Delete()
        Assert.False(CBool(reload().Active))
        whileDeleted()
        item.UnDelete()
        Assert.True(CBool(reload().Active))
        item.Delete(True)
        Assert.Null(reload())
    End Sub

    <Fact>
    Public Sub SoftDeleteUndeleteAndHardDelete()
        Dim data = Db.Connect("Employers")
        Dim e = AddEmployer(data, "Acme", "Austin")
        ' While the employer is soft-deleted, the default Find is empty and the search that
        ' includes inactive rows finds exactly one.
        DeleteCycle(e, Function() e.GetEmployer(e.UID), Sub()
                                                            Assert.Empty(New Employer(data).Find())
                                                            Assert.Single(New Employer(data).Find("", Employer.Direction.Ascending, True))
                                                        End Sub)
    End Sub
End Class
