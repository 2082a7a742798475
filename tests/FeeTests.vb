Imports ZaldaLia

Public Class FeeTests
    ''' <summary>
    ''' Every fee made here gets the same additional charge of 0.5, upward rounding on the fee,
    ''' Restricted True, and a range, amount text and default flag from the caller, so later
    ''' assertions can expect those fixed values on every row.
    ''' </summary>
    Private Shared Function AddFee(ByVal data As PeldaLin.PeldaLinHelper, ByVal table As String, ByVal start As Double, ByVal [end] As Double, ByVal amount As String, Optional ByVal isDefault As Boolean = False) As Fee
        Dim f As New Fee(data) With {.TableName = table, .StartAmount = start, .EndAmount = [end], .FeeAmount = amount, .AdditionalCharge = 0.5, .Round = Fee.eRound.Up, .RoundType = Fee.RoundTypes.Fee, .Restricted = True, .IsDefault = isDefault}
        f.AddNew()
        Return f
    End Function

    ''' <summary>
    ''' Sorting by name lets assertions compare exact arrays whatever order EnumerateFeeTables
    ''' yields the tables in.
    ''' </summary>
    Private Shared Function Names(ByVal data As PeldaLin.PeldaLinHelper) As String()
        Return New Fee(data).EnumerateFeeTables().Select(Function(t) t.Name).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub AddCreatesTableOnceAndGetReadsItBack()
        Dim data = Db.Connect("Fees", "FeeTable")
        Dim f = AddFee(data, "Standard", 0, 100, "2.5%", True)
        Dim second As Fee = Nothing
        ' The second row is added inside UnderCommaCulture, and the assertion below reads back
        ' 100.01 and 0.5, so the start amount and additional charge survive that call unchanged.
        Db.UnderCommaCulture(Sub() second = AddFee(data, "Standard", 100.01, 500, "5"))
        Assert.Equal(New Object() {100.01, 500.0, 0.5}, New Object() {f.GetFee(second.UID).StartAmount, f.GetFee(second.UID).EndAmount, f.GetFee(second.UID).AdditionalCharge})
        Dim tables = New Fee(data).EnumerateFeeTables()
        ' Two fee rows share the name "Standard" but only one table is enumerated, so
        ' EnumerateFeeTables gives one entry per table name, not one per fee row.
        Assert.Single(tables)
        Assert.Equal(New Object() {"Standard", True, True, False}, New Object() {tables(0).Name, tables(0).Restricted, tables(0).IsDefault, tables(0).IsDeleted})
        Dim got = f.GetFee(f.UID)
        Assert.Equal(New Object() {"Standard", 0.0, 100.0, "2.5%", 0.5, Fee.eRound.Up, Fee.RoundTypes.Fee, True, True, False},
                     New Object() {got.TableName, got.StartAmount, got.EndAmount, got.FeeAmount, got.AdditionalCharge, got.Round, got.RoundType, got.Restricted, got.IsDefault, got.IsTableDeleted})
        Assert.Equal("Standard", f.GetDefaultFeeTableName())
        ' An unknown UID makes GetFee throw ApplicationException rather than return Nothing.
        Assert.Throws(Of ApplicationException)(Function() f.GetFee("no-such-fee"))
    End Sub

    <Fact>
    Public Sub UpdateMovesTheDefaultAndDeleteRemovesTheFee()
        Dim data = Db.Connect("Fees", "FeeTable")
        AddFee(data, "Old", 0, 100, "1", True)
        Dim f = AddFee(data, "New", 0, 100, "2")
        ' Adding a row that is not the default leaves the existing default table in place.
        Assert.Equal("Old", f.GetDefaultFeeTableName())
        f.StartAmount = 10
        f.FeeAmount = "3"
        f.AdditionalCharge = 1.25
        f.Restricted = False
        f.IsDefault = True
        ' Updating a row of "New" with IsDefault set moves the default away from "Old", which
        ' GetDefaultFeeTableName shows below.
        Db.UnderCommaCulture(Sub() f.Update(f))
        Dim got = f.GetFee(f.UID)
        Assert.Equal(New Object() {10.0, "3", 1.25, False, True}, New Object() {got.StartAmount, got.FeeAmount, got.AdditionalCharge, got.Restricted, got.IsDefault})
        Assert.Equal("New", f.GetDefaultFeeTableName())
        f.Delete(f)
        Assert.Throws(Of ApplicationException)(Function() f.GetFee(f.UID))
        ' After the only fee of "New" is deleted, "New" is still listed, so deleting one fee does
        ' not remove its table name.
        Assert.Equal({"New", "Old"}, Names(data))
    End Sub

    <Fact>
    Public Sub DeleteTableRemovesItsFeesAndReactivateRestoresAnInactiveTable()
        Dim data = Db.Connect("Fees", "FeeTable")
        AddFee(data, "Gone", 0, 100, "1", True)
        AddFee(data, "Gone", 100, 200, "2")
        AddFee(data, "Kept", 0, 100, "3")
        Dim f As New Fee(data)
        ' DeleteTable removes both rows of "Gone", including the default one, so afterwards no
        ' table is default and GetDefaultFeeTableName returns an empty string.
        f.DeleteTable("Gone")
        Assert.Equal({"Kept"}, Names(data))
        Assert.Equal("", f.GetDefaultFeeTableName())
        Assert.Empty(New Fee(data) With {.TableName = "Gone"}.Find("", Fee.Direction.Ascending))
        ' Marking every row inactive hides all tables from EnumerateFeeTables, yet Find still
        ' returns the rows of "Kept" with IsTableDeleted set, and ReactivateFeeTable then brings
        ' that table back into the list.
        Assert.True(data.ExecuteNonQuery(data.GetConnectionString, "UPDATE FeeTable SET Active = 0"))
        Assert.Empty(Names(data))
        Assert.True((New Fee(data) With {.TableName = "Kept"}).Find("", Fee.Direction.Ascending)(0).IsTableDeleted)
        f.ReactivateFeeTable("Kept")
        Assert.Equal({"Kept"}, Names(data))
    End Sub

    <Fact>
    Public Sub FeeForAnAmountInsideARangeOrNone()
        Dim data = Db.Connect("Fees", "FeeTable")
        AddFee(data, "Standard", 0, 100, "2")
        AddFee(data, "Standard", 100.01, 500, "5")
        AddFee(data, "Other", 0, 1000, "9")
        ' GetFeeAmount picks the row of the probe's table whose range holds Amount: 250.75 lies in
        ' 100.01 to 500, giving "5"; 100.005 falls in the gap after 100, giving Nothing; 100 is
        ' the inclusive end of the first range, giving "2"; 900 gives Nothing even though table
        ' "Other" covers it.
        Dim probe As New Fee(data) With {.TableName = "Standard", .Amount = 250.75}
        Assert.Equal("5", probe.GetFeeAmount().FeeAmount)
        probe.Amount = 100.005
        Db.UnderCommaCulture(Sub() Assert.Null(probe.GetFeeAmount()))
        probe.Amount = 100
        Assert.Equal("2", probe.GetFeeAmount().FeeAmount)
        probe.Amount = 900
        Assert.Null(probe.GetFeeAmount())
    End Sub

    <Fact>
    Public Sub FindByTableAndRangeWithSort()
        Dim data = Db.Connect("Fees", "FeeTable")
        AddFee(data, "Standard", 0, 100, "2")
        AddFee(data, "Standard", 100.01, 500, "5")
        AddFee(data, "Standard", 500.01, 1000, "9")
        AddFee(data, "Other", 0, 100, "1")
        Dim probe As New Fee(data) With {.TableName = "Standard"}
        ' With only TableName set, Find returns all three Standard rows, and the sort column is
        ' matched without regard to case.
        Assert.Equal({"9", "5", "2"}, probe.Find("startamount", Fee.Direction.Descending).Select(Function(x) x.FeeAmount))
        probe.StartAmount = 100.005
        ' A start of 100.005 and an end of 1000 leave out the 0 to 100 row, so only "5" and "9"
        ' remain.
        probe.EndAmount = 1000
        Db.UnderCommaCulture(Sub() Assert.Equal({"5", "9"}, probe.Find("StartAmount", Fee.Direction.Ascending).Select(Function(x) x.FeeAmount)))
        ' A sort string carrying more than a column name is refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() probe.Find("FeeAmount; DROP TABLE Fees", Fee.Direction.Ascending))
    End Sub
End Class
