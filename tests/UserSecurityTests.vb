Imports ZaldaLia

Public Class UserSecurityTests
    Private Shared Function AddUser(ByVal data As PeldaLin.PeldaLinHelper, ByVal name As String, Optional ByVal site As String = "S1") As UserSecurity
        ' The password holds an apostrophe, so quoting must round-trip; RFID is derived from the
        ' name to keep it distinct per user.
        Dim u As New UserSecurity(data) With {.SiteID = site, .UserName = name, .Password = "pw'" & name, .AccessType = 6, .UserType = UserSecurity.UserTypes.ReportUser, .Reports = "R1,R2", .RFID = "RF-" & name}
        u.AddNew()
        Return u
    End Function

    Private Shared Function Fields(ByVal u As UserSecurity) As String
        ' UserType is joined by its enum name, e.g. ReportUser.
        Return String.Join("|", u.SiteID, u.UserName, u.Password, u.AccessType, u.UserType, u.Reports, u.RFID)
    End Function

    <Fact>
    Public Sub IsEmptyOnNoUsersAndOnSome()
        Dim data = Db.Connect("Security")
        Assert.True(New UserSecurity(data).IsEmpty())
        AddUser(data, "amy")
        Assert.False(New UserSecurity(data).IsEmpty())
    End Sub

    <Fact>
    Public Sub AddAndGetById()
        Dim data = Db.Connect("Security")
        Dim u = New UserSecurity(data).GetUser(AddUser(data, "amy").UID)
        Assert.Equal("S1|amy|pw'amy|6|ReportUser|R1,R2|RF-amy", Fields(u))
        ' An unknown ID throws ApplicationException instead of returning Nothing.
        Assert.Throws(Of ApplicationException)(Function() u.GetUser("missing"))
    End Sub

    <Fact>
    Public Sub AuthenticateGivesAccessOnlyForTheRightPassword()
        Dim data = Db.Connect("Security")
        AddUser(data, "amy")
        Dim login As New UserSecurity(data) With {.UserName = "amy", .Password = "pw'amy"}
        ' Without a SiteID, name and password suffice, and success loads the stored AccessType of
        ' 6.
        Assert.True(login.Authenticate())
        Assert.Equal(6L, login.AccessType)
        Assert.True(New UserSecurity(data) With {.SiteID = "S1", .UserName = "amy", .Password = "pw'amy"}.Authenticate())
        ' A SiteID that is given must match the user's site.
        Assert.False(New UserSecurity(data) With {.SiteID = "S2", .UserName = "amy", .Password = "pw'amy"}.Authenticate())
        Dim wrong As New UserSecurity(data) With {.UserName = "amy", .Password = "bad"}
        Assert.False(wrong.Authenticate())
        ' A failed login leaves AccessType at 0.
        Assert.Equal(0L, wrong.AccessType)
    End Sub

    <Fact>
    Public Sub UpdateAndGetByRFID()
        Dim data = Db.Connect("Security")
        Dim u = AddUser(data, "amy")
        u.SiteID = "S9" : u.UserName = "amelia" : u.Password = "new" : u.AccessType = 9 : u.UserType = UserSecurity.UserTypes.User : u.Reports = "R3" : u.RFID = "TAG9"
        u.Update()
        Dim r = u.GetUserByRFID("TAG9")
        Assert.Equal(u.UID, r.UID)
        Assert.Equal("S9|amelia|new|9|User|R3|TAG9", Fields(r))
        ' The old tag now throws, so Update replaced the RFID rather than adding one.
        Assert.Throws(Of ApplicationException)(Function() u.GetUserByRFID("RF-amy"))
    End Sub

    <Fact>
    Public Sub FindFiltersAndSorts()
        Dim data = Db.Connect("Security")
        AddUser(data, "amy") : AddUser(data, "bob") : AddUser(data, "abe", "S2")
        Dim names = Function(users As UserSecurity()) String.Join(",", users.Select(Function(x) x.UserName))
        ' Descending by UserName gives bob, amy, abe.
        Assert.Equal("bob,amy,abe", names(New UserSecurity(data).Find("UserName", UserSecurity.Direction.Descending)))
        ' UserName "a" keeps amy and abe and drops bob.
        Assert.Equal("abe,amy", names(New UserSecurity(data) With {.UserName = "a"}.Find("UserName")))
        ' Several set fields combine, here narrowing to one user.
        Assert.Equal("S2|abe|pw'abe|6|ReportUser|R1,R2|RF-abe", Fields(New UserSecurity(data) With {.SiteID = "S2", .RFID = "RF-abe"}.Find().Single()))
        Assert.Empty(New UserSecurity(data) With {.UserName = "zed"}.Find())
        ' A sort column carrying extra SQL is rejected with ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New UserSecurity(data).Find("UserName; DROP TABLE Security"))
    End Sub

    <Fact>
    Public Sub ListAllAndDelete()
        Dim data = Db.Connect("Security")
        Dim amy = AddUser(data, "amy")
        AddUser(data, "bob")
        Dim admin As New UserSecurity(data)
        ' GetUsers' order is not relied on, so names are sorted before comparing.
        Assert.Equal({"amy", "bob"}, admin.GetUsers().Select(Function(x) x.UserName).OrderBy(Function(x) x))
        admin.Delete(amy)
        Assert.Equal("bob", admin.GetUsers().Single().UserName)
        admin.Delete(admin.GetUsers()(0))
        Assert.Empty(admin.GetUsers())
    End Sub
End Class
