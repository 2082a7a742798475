Imports ZaldaLia

Public Class DataSetHelperTests
    <Fact>
    Public Sub ParsesNameValueListByIndexAndByName()
        Dim dsh As DataSetHelper = New DataSetHelper().Create("Name=Jane;Amount=12.50;;broken;Note=a=b", ";", "=")
        ' The empty piece and "broken" (no "=") are skipped, leaving Name, Amount and Note. Note
        ' splits at its first "=", so its value is "a=b".
        Assert.Equal(3, dsh.FieldCount)
        Assert.Equal("Name", dsh(0).Name)
        Assert.Equal("12.50", dsh("Amount").Value)
        Assert.Equal("a=b", dsh("Note").Value)
        ' An index past the last field gives Nothing.
        Assert.Null(dsh(7))
        ' A name that isn't there gives an empty field, not an error.
        Assert.Equal("", dsh("Missing").Value)
        ' Both separators may be several characters long.
        dsh = New DataSetHelper().Create("First=>Jo,Last=>Smith", ",", "=>")
        Assert.Equal({"Jo", "Smith"}, {dsh("First").Value, dsh(1).Value})
        ' Text with no name/value separator yields no fields.
        Assert.Equal(0, New DataSetHelper().Create("JustText", "|", "=").FieldCount)
        Assert.Equal(0, New DataSetHelper().FieldCount)
    End Sub
End Class
