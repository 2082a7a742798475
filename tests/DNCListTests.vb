Imports ZaldaLia

Public Class DNCListTests
    ''' <summary>
    ''' DNC items are saved with Add. Prevent is False unless passed.
    ''' </summary>
    Private Shared Function AddItem(ByVal data As PeldaLin.PeldaLinHelper, ByVal type As DNCList.Types, ByVal text As String, Optional ByVal prevent As Boolean = False) As DNCList
        Dim d As New DNCList(data) With {.MatchType = type, .MatchText = text, .Prevent = prevent}
        d.Add()
        Return d
    End Function

    <Fact>
    Public Sub AddAndGetOne()
        Dim data = Db.Connect("DNCList")
        Dim d = New DNCList(data).GetDNCItem(AddItem(data, DNCList.Types.Customer, "O'Neil", True).UID)
        Assert.Equal(DNCList.Types.Customer, d.MatchType)
        Assert.Equal("O'Neil", d.MatchText)
        ' Warn is never set here yet reads True, so a new item starts with Warn on.
        Assert.True(d.Warn AndAlso d.Prevent)
        Assert.Null(d.GetDNCItem("missing"))
    End Sub

    <Fact>
    Public Sub UpdateAndDelete()
        Dim data = Db.Connect("DNCList")
        Dim d = AddItem(data, DNCList.Types.Customer, "Smith")
        d.MatchType = DNCList.Types.Bank : d.MatchText = "First Bank" : d.Warn = False : d.Prevent = True
        d.Update()
        Dim r = d.GetDNCItem(d.UID)
        Assert.Equal(DNCList.Types.Bank, r.MatchType)
        Assert.Equal("First Bank", r.MatchText)
        Assert.True(Not r.Warn AndAlso r.Prevent)
        ' Delete on a DNC item removes the row at once; the lookup afterwards returns Nothing.
        r.Delete()
        Assert.Null(d.GetDNCItem(d.UID))
    End Sub

    <Fact>
    Public Sub FindByTypeAndByNameStartingWithStoredText()
        Dim data = Db.Connect("DNCList")
        AddItem(data, DNCList.Types.Customer, "Smith")
        AddItem(data, DNCList.Types.Company, "Acme")
        AddItem(data, DNCList.Types.Company, "Zeta")
        Dim texts = Function(items As DNCList()) String.Join(",", items.Select(Function(x) x.MatchText))
        Assert.Equal("Zeta,Smith,Acme", texts(New DNCList(data).Find("MatchText", DNCList.Direction.Descending)))
        Assert.Equal("Acme,Zeta", texts(New DNCList(data) With {.MatchType = DNCList.Types.Company}.Find("MatchText")))
        ' Matching runs the other way round: a stored text that begins the searched text matches.
        ' "Smith" begins "Smith Holdings".
        Assert.Equal("Smith", texts(New DNCList(data) With {.MatchText = "Smith Holdings"}.Find()))
        ' "Smi" is shorter than the stored "Smith", so the stored text is not its start and
        ' nothing matches.
        Assert.Equal("", texts(New DNCList(data) With {.MatchText = "Smi"}.Find()))
        ' The type filter applies too: "Smith" is a Customer item, so a Company search for "Smith
        ' Holdings" finds nothing.
        Assert.Equal("", texts(New DNCList(data) With {.MatchType = DNCList.Types.Company, .MatchText = "Smith Holdings"}.Find()))
        Assert.Equal("Acme", texts(New DNCList(data) With {.MatchType = DNCList.Types.Company, .MatchText = "Acme Corp"}.Find()))
        ' A direction word in the sort column is refused, as in the other Find methods.
        Assert.Throws(Of ArgumentException)(Function() New DNCList(data).Find("MatchText DESC"))
    End Sub
End Class
