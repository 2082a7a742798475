Imports ZaldaLia

Public Class SystemOptionsTests
    ''' <summary>
    ''' Compares every public property of the two instances by reflection with Object.Equals, which
    ''' compares boxed values by value, and passes the property name as the failure message so a
    ''' mismatch names the field.
    ''' </summary>
    Private Shared Sub AssertSame(ByVal expected As SystemOptions, ByVal actual As SystemOptions)
        For Each p In GetType(SystemOptions).GetProperties()
            Assert.True(Equals(p.GetValue(expected), p.GetValue(actual)), p.Name)
        Next
    End Sub

    <Fact>
    Public Sub FirstLoadCreatesTheRowWithTheClassDefaults()
        Dim data = Db.Connect("SystemOptions")
        Dim first As New SystemOptions(data)
        ' The first construction must leave exactly one row; the second must read that row back
        ' rather than add another, so the count is still 1 and every property matches.
        Assert.Equal(1, data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM SystemOptions").Tables(0).Rows.Count)
        Dim loaded As New SystemOptions(data)
        AssertSame(first, loaded)
        Assert.Equal(1, data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM SystemOptions").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UpdateIsSeenOnTheNextLoad()
        Dim data = Db.Connect("SystemOptions")
        Dim options As New SystemOptions(data)
        ' Every option gets a value other than its default.
        For Each p In GetType(SystemOptions).GetProperties()
            Dim v As Object = p.GetValue(options)
            ' Each type gets its own change: Booleans flip, the enum becomes Front, strings take a
            ' value with an apostrophe and a non-ASCII character that must survive saving,
            ' Integers add 3, and any other numeric type adds 3.25 and converts back to its own
            ' type.
            If TypeOf v Is Boolean Then
                p.SetValue(options, Not CBool(v))
            ElseIf TypeOf v Is SystemOptions.SuperimposeSides Then
                p.SetValue(options, SystemOptions.SuperimposeSides.Front)
            ElseIf TypeOf v Is String Then
                p.SetValue(options, "x'y€")
            ElseIf TypeOf v Is Integer Then
                p.SetValue(options, CInt(v) + 3)
            Else
                p.SetValue(options, Convert.ChangeType(CDbl(v) + 3.25, v.GetType()))
            End If
        Next
        ' Via the +3.25 branch, this means CTRMinimumAmount started at 3000.
        Assert.Equal(3003.25, options.CTRMinimumAmount)
        Db.UnderCommaCulture(Sub() options.Update())
        ' A fresh instance on the same data must read back every changed value.
        AssertSame(options, New SystemOptions(data))
    End Sub
End Class
