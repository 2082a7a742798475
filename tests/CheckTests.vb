Imports PeldaLin
Imports ZaldaLia

Public Class CheckTests
    Private Shared Function Fields(ByVal c As Check) As String()
        ' TransDate is stored as text, so it goes through CDate and back to a string. Both sides
        ' are then formatted the same way whatever the stored text looks like.
        Return {c.CheckNo, c.TransAmount, c.TransFee, c.TotalAmount, CStr(CDate(c.TransDate)), CStr(c.CheckDate), c.Memo, c.RawMICR, c.FeeCharged, c.FeeExpected, c.CheckType, c.LocationID, c.TransID, c.TransactionNo}
    End Function

    Private Shared Function Paths(ByVal c As Check) As String()
        Return {c.CheckImageS1Path, c.CheckImageS2Path, c.BadCheckImageS1Path, c.BadCheckImageS2Path, c.AdditionalImage1Path, c.AdditionalImage2Path}
    End Function

    Private Shared Function Images(ByVal c As Check) As Image()
        Return {c.CheckImageS1, c.CheckImageS2, c.BadCheckImageS1, c.BadCheckImageS2, c.AdditionalImage1, c.AdditionalImage2}
    End Function

    ''' <summary>Check numbers found, by number, by a Check with no CheckDate that setUp fills.</summary>
    Private Shared Function Query(ByVal data As PeldaLinHelper, ByVal setUp As Action(Of Check), Optional ByVal order As Check.Direction = Check.Direction.Ascending, Optional ByVal top As Integer = 0) As String
        ' CheckDate is cleared because a new Check's defaults narrow Find by date: the bare Find
        ' below misses the redated check, while this query finds it. Find sorts by CheckNo before
        ' applying top, and a top of 0 returns every match.
        Dim q As New Check(data) With {.CheckDate = Nothing}
        setUp(q)
        Return String.Join(",", q.Find("CheckNo", order, top).Select(Function(c) c.CheckNo))
    End Function

    <Fact>
    Public Sub AddWithSixImagesThenGetAndGetNoImages()
        ' Uses the transaction tests' table list because Find joins checks to their transactions.
        Dim data As PeldaLinHelper = Db.Connect(TransactionTests.Tables)
        Dim c As New Check(data) With {.CheckNo = "1001", .TransAmount = "150.25", .TransFee = "5", .TotalAmount = "145.25", .TransDate = "12/1/2026 10:30:00 AM", .CheckDate = #11/28/2026#,
            .Memo = "rent", .RawMICR = "T021000021T 123456789U 1001", .FeeCharged = "5", .FeeExpected = "4", .CheckType = "Payroll", .LocationID = "L1", .TransID = "T1",
            .CheckImageS1Path = "s1", .CheckImageS2Path = "s2", .BadCheckImageS1Path = "b1", .BadCheckImageS2Path = "b2", .AdditionalImage1Path = "a1", .AdditionalImage2Path = "a2",
            .CheckImageS1 = Db.Picture(Color.Red), .CheckImageS2 = Db.Picture(Color.Green), .BadCheckImageS1 = Db.Picture(Color.Blue),
            .BadCheckImageS2 = Db.Picture(Color.Black), .AdditionalImage1 = Db.Picture(Color.White), .AdditionalImage2 = Db.Picture(Color.Gray)}
        c.AddNew()
        ' TransFee "5" comes back as "5.0000" while the amounts keep their text, and a check with
        ' no transaction reports TransactionNo "0".
        Dim expected() As String = {"1001", "150.25", "5.0000", "145.25", CStr(#12/1/2026 10:30:00 AM#), "11/28/2026", "rent", "T021000021T 123456789U 1001", "5", "4", "Payroll", "L1", "T1", "0"}
        Dim back As Check = c.GetCheck(c.UID)
        Assert.Equal(expected, Fields(back))
        Assert.Equal({"s1", "s2", "b1", "b2", "a1", "a2"}, Paths(back))
        Assert.All(Images(back), Sub(i) Assert.Equal(New Size(8, 8), i.Size))
        ' Only the last slot's color is checked; the size check above covers all six images.
        Assert.Equal(Color.Gray.ToArgb, CType(back.AdditionalImage2, Bitmap).GetPixel(1, 1).ToArgb)
        Dim bare As Check = c.GetCheckNoImages(c.UID)
        Assert.Equal(expected, Fields(bare))
        Assert.All(Images(bare), Sub(i) Assert.Null(i))
        ' Saved from a read without images, the check keeps its images and their paths.
        bare.Memo = "rent, May"
        ' Saving a record read without images must keep the stored images and paths; the re-read
        ' below checks the memo, every path and every image size.
        bare.Update()
        back = c.GetCheck(c.UID)
        Assert.Equal({"rent, May", "s1", "s2", "b1", "b2", "a1", "a2"}, {back.Memo}.Concat(Paths(back)))
        Assert.All(Images(back), Sub(i) Assert.Equal(New Size(8, 8), i.Size))
        ' An unknown UID gives Nothing from both getters rather than an exception.
        Assert.Null(c.GetCheck("none"))
        Assert.Null(c.GetCheckNoImages("none"))
    End Sub

    <Fact>
    Public Sub UpdateChangesFieldsPathsAndImages()
        Dim data As PeldaLinHelper = Db.Connect(TransactionTests.Tables)
        Dim c As Check = TransactionTests.NewCheck(data, 1001, 100)
        c.Memo = "changed"
        c.TransAmount = "90.5"
        c.CheckDate = #11/2/2026#
        c.AdditionalImage1Path = "a1"
        ' On a record read with its images, a Nothing image is saved as a cleared image, and a
        ' newly set one is stored.
        c.CheckImageS1 = Nothing
        c.AdditionalImage2 = Db.Picture(Color.Blue)
        c.Update()
        Dim back As Check = c.GetCheck(c.UID)
        Assert.Equal({"changed", "90.5", "11/2/2026", "a1"}, {back.Memo, back.TransAmount, CStr(back.CheckDate), back.AdditionalImage1Path})
        Assert.Null(back.CheckImageS1)
        Assert.NotNull(back.AdditionalImage2)
    End Sub

    <Fact>
    Public Sub FindJoinedToItsTransactionByNumberAmountDatesSortAndTop()
        Dim data As PeldaLinHelper = Db.Connect(TransactionTests.Tables)
        ' The three checks carry amounts 100, 200 and 300, and each is tied to a transaction. The
        ' third is moved to past dates, and 1004 gets no transaction, so the joined Find never
        ' returns it.
        For i As Integer = 1 To 3
            Dim c As Check = TransactionTests.NewCheck(data, 1000 + i, 100 * i)
            If i = 3 Then
                c.TransDate = CStr(Today.AddDays(-2))
                c.CheckDate = Today.AddDays(-3)
                c.Update()
            End If
            TransactionTests.NewTrans(data, "T" & i, Nothing, Nothing, Nothing, c)
        Next
        TransactionTests.NewCheck(data, 1004, 100)
        Assert.Equal("1001,1002,1003", Query(data, Sub(q) q.Memo = "pay"))
        Assert.Equal("1002", Query(data, Sub(q) q.CheckNo = "1002"))
        Assert.Equal("1001", Query(data, Sub(q) q.TransAmount = "100"))
        ' A comparison prefix in TransAmount works as an operator: ">=200" matches 200 and 300.
        Assert.Equal("1002,1003", Query(data, Sub(q) q.TransAmount = ">=200"))
        Assert.Equal("1003", Query(data, Sub(q) q.TransDate = CStr(Today.AddDays(-2))))
        Assert.Equal("1003", Query(data, Sub(q) q.CheckDate = Today.AddDays(-3)))
        Assert.Equal("1001,1002", Query(data, Sub(q) q.TransDate = CStr(Today)))
        ' Transaction numbers start at 1000 in creation order: T1 gets 1000 and T2 gets 1001.
        ' Searching TransactionNo "1001" therefore finds check 1002.
        Assert.Equal("1002", Query(data, Sub(q) q.TransactionNo = "1001"))
        ' Descending order with a top of 2 keeps 1003 and 1002, which shows the sort runs before
        ' the limit.
        Assert.Equal("1003,1002", Query(data, Sub(q) q.Memo = "pay", Check.Direction.Descending, 2))
        Dim found() As Check = New Check(data).Find()
        Assert.Equal({"1001", "1002"}, found.Select(Function(c) CStr(c.CheckNo)).OrderBy(Function(n) n))
        Assert.Equal("1000", found.Single(Function(c) c.CheckNo = "1001").TransactionNo)
        ' Find loads images, unlike GetCheckNoImages.
        Assert.NotNull(found(0).CheckImageS1)
    End Sub

    <Fact>
    Public Sub TransferToAnotherCustomerAndDelete()
        Dim data As PeldaLinHelper = Db.Connect(TransactionTests.Tables)
        Dim c As Check = TransactionTests.NewCheck(data, 1001, 100)
        Dim other As Check = TransactionTests.NewCheck(data, 1002, 100)
        Dim t As Transaction = TransactionTests.NewTrans(data, "A", TransactionTests.NewCustomer(data, "Ann"), Nothing, Nothing, c)
        ' The transfer moves the check's transaction to the new customer, which is confirmed by
        ' reading the transaction back.
        c.TransferCheckTo(TransactionTests.NewCustomer(data, "Bob").UID)
        Assert.Equal("Bob", New Transaction(data).GetTransaction(t.TransactionID).Customer.FirstName)
        ' Delete removes the check passed in; the other check must survive.
        c.Delete(c)
        Assert.Null(c.GetCheck(c.UID))
        Assert.NotNull(c.GetCheck(other.UID))
    End Sub
End Class
