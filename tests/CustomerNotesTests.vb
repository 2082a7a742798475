Imports ZaldaLia

Public Class CustomerNotesTests
    ''' <summary>
    ''' Saves the note with AddNew first. Only when a date is passed does it overwrite NoteDate and
    ''' call Update, so an omitted date keeps whatever stamp AddNew gave the note.
    ''' </summary>
    Private Shared Function AddNote(ByVal data As PeldaLin.PeldaLinHelper, ByVal customerUID As String, ByVal text As String, Optional ByVal noteDate As Date = Nothing) As CustomerNotes
        Dim n As New CustomerNotes(data) With {.CustomerUID = customerUID, .Note = text}
        n.AddNew()
        ' A Date compared with Nothing is compared with Date.MinValue, so the optional default
        ' means "no date given".
        If noteDate <> Nothing Then
            n.NoteDate = noteDate
            n.Update()
        End If
        Return n
    End Function

    Private Shared Function Texts(ByVal notes As CustomerNotes()) As String
        ' Notes are joined in the order Find returns them, so each assertion checks order as well
        ' as membership.
        Return String.Join(",", notes.Select(Function(n) n.Note))
    End Function

    <Fact>
    Public Sub AddNewThenGetOne()
        Dim data = Db.Connect("CustomerNotes")
        Dim n = AddNote(data, "c1", "Called about 'loan'")
        Dim got = n.GetCustomerNote(n.UID)
        Assert.Equal("Called about 'loan'", got.Note)
        Assert.Equal("c1", got.CustomerUID)
        Assert.True(got.Active)
        ' A ten-minute window around the current time shows AddNew stamps the note with the
        ' current time.
        Assert.InRange(got.NoteDate, Now.AddMinutes(-5), Now.AddMinutes(5))
        Assert.Null(n.GetCustomerNote("no-such-id"))
    End Sub

    <Fact>
    Public Sub UpdateChangesTextAndDate()
        Dim data = Db.Connect("CustomerNotes")
        Dim n = AddNote(data, "c1", "old")
        n.Note = "new"
        n.NoteDate = #12/15/2024 6:29:52 PM#
        n.Update()
        Dim got = n.GetCustomerNote(n.UID)
        Assert.Equal("new", got.Note)
        Assert.Equal(#12/15/2024 6:29:52 PM#, got.NoteDate)
    End Sub

    <Fact>
    Public Sub FindByCustomerDateTextAndActive()
        Dim data = Db.Connect("CustomerNotes")
        AddNote(data, "c1", "alpha", #1/2/2020 9:00:00 AM#)
        AddNote(data, "c1", "beta", #1/3/2020 9:00:00 AM#)
        Dim gone = AddNote(data, "c1", "gamma", #1/4/2020 9:00:00 AM#)
        gone.Delete(gone)
        AddNote(data, "c2", "delta", #1/5/2020 9:00:00 AM#)
        AddNote(data, "c1", "today")
        Dim finder As New CustomerNotes(data) With {.CustomerUID = "c1"}
        ' A finder's NoteDate starts at Now, so it finds the day's notes; an unset date filters nothing.
        Assert.Equal("today", Texts(finder.Find()))
        finder.NoteDate = Nothing
        ' With the date filter cleared, the search covers all of c1's active notes, newest first:
        ' today, then beta (3 Jan), then alpha (2 Jan). Gamma is inactive and delta belongs to c2.
        Assert.Equal("today,beta,alpha", Texts(finder.Find("NoteDate", CustomerNotes.Direction.Descending)))
        ' The third argument True brings inactive notes back, so gamma sits between beta and
        ' today.
        Assert.Equal("alpha,beta,gamma,today", Texts(finder.Find("NoteDate", CustomerNotes.Direction.Ascending, True)))
        ' The fourth argument keeps only the first row of the sorted result.
        Assert.Equal("alpha", Texts(finder.Find("NoteDate", CustomerNotes.Direction.Ascending, False, 1)))
        ' A date with no time still matches beta, stored at 9:00, so the date filter compares
        ' whole days.
        finder.NoteDate = #1/3/2020#
        Assert.Equal("beta", Texts(finder.Find()))
        finder.NoteDate = Nothing
        ' A leading "!" negates the text filter: alpha is the one active c1 note with "al", so it
        ' drops out.
        finder.Note = "!al"
        Assert.Equal("beta,today", Texts(finder.Find("Note")))
    End Sub

    <Fact>
    Public Sub ListsACustomersActiveNotesNewestFirst()
        Dim data = Db.Connect("CustomerNotes")
        AddNote(data, "c1", "older", #1/2/2020#)
        AddNote(data, "c1", "newest", #3/2/2021#)
        AddNote(data, "c1", "middle", #6/2/2020#)
        Dim gone = AddNote(data, "c1", "gone", #1/1/2022#)
        gone.Delete(gone)
        AddNote(data, "c2", "other")
        Assert.Equal("newest,middle,older", Texts(New CustomerNotes(data).GetCustomerNotes("c1")))
        ' A customer with no notes gives an empty array, not Nothing.
        Assert.Empty(New CustomerNotes(data).GetCustomerNotes("c3"))
    End Sub

    <Fact>
    Public Sub SoftDeleteUnDeleteAndHardDelete()
        Dim data = Db.Connect("CustomerNotes")
        Dim n = AddNote(data, "c1", "note")
        n.Delete(n)
        Assert.False(n.GetCustomerNote(n.UID).Active)
        n.UnDelete(n)
        Assert.True(n.GetCustomerNote(n.UID).Active)
        n.Delete(n, True)
        Assert.Null(n.GetCustomerNote(n.UID))
    End Sub
End Class
