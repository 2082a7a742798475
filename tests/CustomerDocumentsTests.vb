Imports ZaldaLia

Public Class CustomerDocumentsTests
    Private Shared Function AddDocument(ByVal data As PeldaLin.PeldaLinHelper, ByVal customerUID As String, ByVal name As String, ByVal added As Date) As CustomerDocuments
        ' Every document gets a 12 by 12 image, which the size checks rely on.
        Dim doc As New CustomerDocuments(data) With {.CustomerUID = customerUID, .DocumentName = name, .DateAdded = added, .Image = Db.Picture(Color.Gray, 12)}
        doc.AddNew()
        Return doc
    End Function

    Private Shared Function Names(ByVal docs As CustomerDocuments()) As String
        Return String.Join(",", docs.Select(Function(d) d.DocumentName))
    End Function

    <Fact>
    Public Sub AddNewWithImageThenGet()
        Dim data = Db.Connect("CustomerDocuments")
        ' The apostrophe and backslashes test escaping. DateAdded must keep its time of day down
        ' to the second.
        Dim doc As New CustomerDocuments(data) With {.CustomerUID = "c1", .DateAdded = #12/15/2024 6:29:52 PM#, .DocumentName = "Lease 'A'",
            .DocumentDescription = "signed", .DocumentType = "Lease", .DocumentExtension = ".jpg", .ImagePath = "C:\docs\lease.jpg", .Image = Db.Picture(Color.Gray, 12)}
        doc.AddNew()
        Dim got = doc.GetDocument(doc.UID)
        Assert.Equal(doc.UID, got.UID)
        Assert.Equal("c1", got.CustomerUID)
        Assert.Equal(#12/15/2024 6:29:52 PM#, got.DateAdded)
        Assert.Equal("Lease 'A'|signed|Lease|.jpg|C:\docs\lease.jpg", String.Join("|", got.DocumentName, got.DocumentDescription, got.DocumentType, got.DocumentExtension, got.ImagePath))
        Assert.Equal(New Size(12, 12), got.Image.Size)
        ' An unknown UID gives Nothing.
        Assert.Null(doc.GetDocument("no-such-id"))
    End Sub

    <Fact>
    Public Sub UpdateRewritesFieldsAndImage()
        Dim data = Db.Connect("CustomerDocuments")
        Dim doc = AddDocument(data, "c1", "old", #1/2/2020#)
        Dim got = doc.GetDocument(doc.UID)
        got.DocumentName = "new"
        got.DateAdded = #3/4/2021 5:06:07 PM#
        got.Image = Db.Picture(Color.Red, 20)
        got.Update()
        got = doc.GetDocument(doc.UID)
        Assert.Equal("new", got.DocumentName)
        Assert.Equal(#3/4/2021 5:06:07 PM#, got.DateAdded)
        Assert.Equal(New Size(20, 20), got.Image.Size)
    End Sub

    <Fact>
    Public Sub DeleteOneAndDeleteAll()
        Dim data = Db.Connect("CustomerDocuments")
        Dim first = AddDocument(data, "c1", "a", #1/2/2020#)
        AddDocument(data, "c1", "b", #1/3/2020#)
        AddDocument(data, "c2", "c", #1/4/2020#)
        ' Delete returns True and removes only the document passed in.
        Assert.True(first.Delete(first))
        Assert.Null(first.GetDocument(first.UID))
        Assert.Equal("b", Names(first.GetDocuments("c1")))
        ' DeleteAll removes only the named customer's documents. GetDocuments then returns an
        ' empty array, not Nothing.
        Assert.True(first.DeleteAll("c1"))
        Assert.Empty(first.GetDocuments("c1"))
        Assert.Equal("c", Names(first.GetDocuments("c2")))
    End Sub

    <Fact>
    Public Sub ListsACustomersDocumentsByDate()
        Dim data = Db.Connect("CustomerDocuments")
        ' The documents are added out of date order. GetDocuments must sort them by DateAdded
        ' ascending and load their images.
        AddDocument(data, "c1", "middle", #6/2/2020#)
        AddDocument(data, "c1", "oldest", #1/2/2020#)
        AddDocument(data, "c1", "newest", #3/2/2021#)
        AddDocument(data, "c2", "other", #1/1/2019#)
        Dim docs = New CustomerDocuments(data).GetDocuments("c1")
        Assert.Equal("oldest,middle,newest", Names(docs))
        Assert.Equal(New Size(12, 12), docs(2).Image.Size)
        ' A customer with no documents gets an empty array.
        Assert.Empty(New CustomerDocuments(data).GetDocuments("c3"))
    End Sub
End Class
