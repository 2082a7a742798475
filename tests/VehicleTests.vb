Imports ZaldaLia

Public Class VehicleTests
    Friend Shared Function Widths(ParamArray images() As Image) As Object()
        ' Each image becomes its width, or Nothing when absent, boxed as Object so both compare in
        ' one array; tests tell images apart by width, expecting it to equal the number given to
        ' Db.Picture.
        Return images.Select(Function(i) If(i Is Nothing, CObj(Nothing), i.Width)).ToArray()
    End Function

    Friend Shared Function AddVehicle(ByVal data As PeldaLin.PeldaLinHelper, ByVal vin As String, ByVal make As String, ByVal year As String) As Vehicle
        ' Both additional-image paths are built from the VIN, so they can be checked after reload.
        Dim v As New Vehicle(data) With {.VIN = vin, .Make = make, .Model = "Civic", .Year = year, .ExteriorColor = "Red", .Mileage = "42000", .TagNumber = "ABC123", .Notes = "clean", .AdditionalImage1Path = "/scans/" & vin & "-1.tif", .AdditionalImage2Path = "/scans/" & vin & "-2.tif"}
        v.TitleImageS1 = Db.Picture(Color.Red, 8)
        v.TitleImageS2 = Db.Picture(Color.Green, 9)
        v.AdditionalImage1 = Db.Picture(Color.Blue, 10)
        v.AdditionalImage2 = Db.Picture(Color.Black, 11)
        v.AddNew()
        Return v
    End Function

    <Fact>
    Public Sub AddWithTitleAndAdditionalImages()
        Dim data = Db.Connect("Vehicles")
        Dim v = AddVehicle(data, "1HGCM82633A004352", "Honda", "2019")
        Dim got = v.GetVehicle(v.UID)
        ' Active reads back True although it was never set.
        Assert.Equal(New Object() {"1HGCM82633A004352", "Honda", "Civic", "2019", "Red", "42000", "ABC123", "clean", True},
                     New Object() {got.VIN, got.Make, got.Model, got.Year, got.ExteriorColor, got.Mileage, got.TagNumber, got.Notes, got.Active})
        Assert.Equal(New Object() {8, 9, 10, 11}, Widths(got.TitleImageS1, got.TitleImageS2, got.AdditionalImage1, got.AdditionalImage2))
        Assert.Equal({"/scans/1HGCM82633A004352-1.tif", "/scans/1HGCM82633A004352-2.tif"}, {got.AdditionalImage1Path, got.AdditionalImage2Path})
        ' An unknown UID gives Nothing rather than an exception.
        Assert.Null(v.GetVehicle("no-such-uid"))
    End Sub

    <Fact>
    Public Sub UpdateFieldsAndImages()
        Dim data = Db.Connect("Vehicles")
        Dim v = AddVehicle(data, "VIN1", "Honda", "2019")
        Dim got = v.GetVehicle(v.UID)
        got.Mileage = "50000"
        got.AdditionalImage1Path = "/scans/1FTFW-extra.tif"
        got.TitleImageS1 = Db.Picture(Color.White, 16)
        ' Clearing AdditionalImage2 removes the image, but its path stays as before.
        got.AdditionalImage2 = Nothing
        got.Update()
        got = v.GetVehicle(v.UID)
        Assert.Equal({"50000", "/scans/1FTFW-extra.tif", "/scans/VIN1-2.tif"}, {got.Mileage, got.AdditionalImage1Path, got.AdditionalImage2Path})
        ' Only the replaced and cleared images change: TitleImageS1 is now 16 wide,
        ' AdditionalImage2 is Nothing, the others keep 9 and 10.
        Assert.Equal(New Object() {16, 9, 10, Nothing}, Widths(got.TitleImageS1, got.TitleImageS2, got.AdditionalImage1, got.AdditionalImage2))
    End Sub

    <Fact>
    Public Sub FindFiltersAndSortsOnListedColumns()
        Dim data = Db.Connect("Vehicles")
        AddVehicle(data, "VIN1", "Honda", "2019")
        AddVehicle(data, "VIN2", "Honda", "2021")
        AddVehicle(data, "VIN3", "Ford", "2019")
        Dim probe As New Vehicle(data) With {.Make = "Hon"}
        ' "Hon" matches both Hondas, and Year descending puts VIN2 (2021) before VIN1 (2019).
        Assert.Equal({"VIN2", "VIN1"}, probe.Find("Year", Vehicle.Direction.Descending).Select(Function(x) x.VIN))
        ' The sort column is accepted in lower case.
        Assert.Equal({"VIN1", "VIN3"}, New Vehicle(data) With {.Year = "2019"}.Find("vin").Select(Function(x) x.VIN))
        ' A fourth argument of 1 returns one of the three vehicles.
        Assert.Single(New Vehicle(data).Find("Make", Vehicle.Direction.Ascending, False, 1))
        ' An image column cannot be sorted on, and a direction written into the column name is
        ' rejected, so direction goes through the parameter.
        Assert.Throws(Of ArgumentException)(Function() probe.Find("TitleImageS1"))
        Assert.Throws(Of ArgumentException)(Function() probe.Find("Make DESC"))
    End Sub

    <Fact>
    Public Sub DeleteUndeleteAndPermanentDelete()
        Dim data = Db.Connect("Vehicles")
        Dim v = AddVehicle(data, "VIN1", "Honda", "2019")
        EmployerTests.DeleteCycle(v, Function() v.GetVehicle(v.UID), Sub()
                                                                     ' A deleted vehicle is hidden from a plain Find but
                                                                     ' returned when the third argument is True.
                                                                     Assert.Empty(New Vehicle(data).Find())
                                                                     Assert.Single(New Vehicle(data).Find("", Vehicle.Direction.Ascending, True))
                                                                 End Sub)
    End Sub
End Class
