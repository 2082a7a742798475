Imports PeldaLin
<Serializable()> _
Public Class UserSecurity
    ''' <summary>
    ''' Helper supplied by the only constructor and used by every query method; the objects that
    ''' Find, GetUser and GetUserByRFID create are given this same helper instance.
    ''' </summary>
    Private data As PeldaLinHelper
    '--- [ PRIVATE MEMBER VARIABLES ]----------------------
    Private strUID As String = ""
    Private strSiteID As String = ""
    Private strUserName As String = ""
    Private strPassword As String = ""
    ''' <summary>
    ''' Authenticate overwrites this with the AccessType column of the matched row.
    ''' </summary>
    Private lngAccessType As Long = 0
    Private lngUserType As Long = 0
    Private strReports As String = ""
    Private objDataTable As New DataTable()
    ''' <summary>
    ''' Stored as its numeric value in the UserType column; the Long field below holds it.
    ''' </summary>
    Public Enum UserTypes
        Administrator = 0
        User = 1
        ReportUser = 2
    End Enum
    ''' <summary>
    ''' Auto-property with no private field; AddNew, Update and Find read it directly.
    ''' </summary>
    Public Property RFID As [String] = ""

    '--- [ PUBLIC PROPERTIES ]----------------------------
    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property
    Public Property SiteID() As String
        Get
            Return strSiteID
        End Get
        Set(ByVal Value As String)
            strSiteID = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return strUserName
        End Get
        Set(ByVal Value As String)
            strUserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return strPassword
        End Get
        Set(ByVal Value As String)
            strPassword = Value
        End Set
    End Property
    Public Property AccessType() As Long
        Get
            Return lngAccessType
        End Get
        Set(ByVal Value As Long)
            lngAccessType = Value
        End Set
    End Property
    Public Property Items() As DataTable
        Get
            Return objDataTable
        End Get
        Set(ByVal Value As DataTable)
            objDataTable = Value
        End Set
    End Property
    Public Property UserType() As UserTypes
        Get
            ' Returns the Long field as UserTypes by implicit conversion, so a stored value such
            ' as 5 comes back as an unnamed enum value.
            Return lngUserType
        End Get
        Set(ByVal Value As UserTypes)
            lngUserType = Value
        End Set
    End Property
    Public Property Reports() As String
        Get
            Return strReports
        End Get
        Set(ByVal Value As String)
            strReports = Value
        End Set
    End Property

    '--- [ PUBLIC METHODS ]-------------------------------
    Public Function IsEmpty() As Boolean
        Try
            Dim ds As New DataSet()
            Dim strSQL As String = "SELECT * FROM Security"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' True only when the Security table has no rows at all, whatever the current field
            ' values.
            If ds.Tables(0).Rows.Count <> 0 Then Return False Else Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function Authenticate() As Boolean
        Try
            Dim ds As New DataSet()
            Dim strSQL As String = ""

            ' With no SiteID set, the user name and password are matched across every site.
            If strSiteID = "" Then
                strSQL = "SELECT * FROM Security WHERE UserName = '" & rq(strUserName) & "' AND Password = '" & rq(strPassword) & "'"
            Else
                strSQL = "SELECT * FROM Security WHERE SiteID = '" & rq(strSiteID) & "' AND UserName = '" & rq(strUserName) & "' AND Password = '" & rq(strPassword) & "'"
            End If
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If ds.Tables(0).Rows.Count <> 0 Then
                ' Only the first matching row is read. Its AccessType goes through ToString and
                ' CLng, so a text value like "3" becomes 3.
                lngAccessType = CLng(ds.Tables(0).Rows(0)("AccessType").ToString)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Sub AddNew()
        Try
            ' A new key is made for every insert.
            Dim strNewUID As String = System.Guid.NewGuid().ToString()
            Dim strSQL As String, bResult As Boolean

            strSQL = "INSERT INTO Security (UserID, SiteID, UserName, Password, AccessType, UserType, Reports, RFID)"
            strSQL += " VALUES('" & strNewUID & "','" & rq(strSiteID) & "','" & rq(strUserName) & "','" & rq(strPassword) & "'," & lngAccessType & "," & lngUserType & ",'" & rq(strReports) & "','" & rq(RFID) & "')"

            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)

            ' ExecuteNonQuery reports failure as False, so the helper's stored last error is
            ' raised instead.
            If Not bResult Then Throw data.LastDataError.GetException
            ' Set only after the insert succeeds, so a failed AddNew leaves UID unchanged.
            strUID = strNewUID
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub Update()
        Try
            Dim strSQL As String, bResult As Boolean

            ' Rewrites every column of the row whose UserID equals strUID. On an object that was
            ' never added or loaded, strUID is still its initial empty string.
            strSQL = "UPDATE Security SET SiteID = '" & rq(strSiteID) & "', UserName = '" & rq(strUserName) & "', Password = '" & rq(strPassword) & "', AccessType = " & lngAccessType & ", UserType = " & lngUserType & ", Reports = '" & rq(strReports) & "', RFID = '" & rq(RFID) & "' WHERE UserID = '" & strUID & "'"
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)

            If Not bResult Then Throw data.LastDataError.GetException()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum
    Public Function Find() As UserSecurity()
        Return Find("", Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String) As UserSecurity()
        Return Find(OrderBy, Direction.Ascending)
    End Function
    ''' <summary>
    ''' The only names allowed in an OrderBy list, because that list is joined into the SQL text as
    ''' it is.
    ''' </summary>
    Private Shared ReadOnly SortColumns As String() = {"UserID", "SiteID", "UserName", "Password", "AccessType", "UserType", "Reports", "RFID"}
    ''' <summary>
    ''' Splits on commas, trims each name and compares it to SortColumns ignoring case. "username,
    ''' SiteID" passes, but "UserName DESC" fails, and "UserName," fails on its empty second part.
    ''' </summary>
    Private Shared Function IsSortColumnList(ByVal OrderBy As String) As Boolean
        For Each part As String In OrderBy.Split(","c)
            Dim name As String = part.Trim()
            If Not Array.Exists(SortColumns, Function(c) String.Equals(c, name, StringComparison.OrdinalIgnoreCase)) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Query by example: each filter comes from this object's current SiteID, UserName, Password,
    ''' AccessType, UserType and RFID values. Set those fields before calling.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As UserSecurity()
        Try
            Dim objUsers() As UserSecurity = {}
            Dim ds As DataSet
            Dim strSQL As String = ""

            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "SiteID", Me.strSiteID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "UserName", Me.strUserName, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "Password", Me.strPassword, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "AccessType", Me.lngAccessType, DataType.oNumber)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "UserType", Me.lngUserType, DataType.oNumber)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "RFID", Me.RFID, DataType.oString)


            If strSQL <> "" Then
                strSQL = "SELECT * FROM Security WHERE " & strSQL
            Else
                strSQL = "SELECT * FROM Security " & strSQL
            End If
            ' If "AND" appears anywhere, the text is cut one character before its last occurrence.
            ' For "... SiteID = 'x' AND", the last index points at "A", and the minus 1 also drops
            ' the preceding space.
            If strSQL.IndexOf("AND") <> -1 Then
                strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            End If
            If OrderBy <> "" Then
                ' The check runs before the list is added to the SQL. Any unknown name throws
                ' ArgumentException and no query runs.
                If Not IsSortColumnList(OrderBy) Then Throw New ArgumentException("Invalid sort column.", "OrderBy")
                ' Only values 1 and 2 add an ORDER BY; any other Direction value leaves the result
                ' unsorted.
                Select Case Direction
                    Case Direction.Ascending
                        strSQL = strSQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strSQL = strSQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' With zero rows this is ReDim(-1), which gives an empty array rather than Nothing.
            ReDim objUsers(ds.Tables(0).Rows.Count - 1)
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                objUsers(i) = New UserSecurity(data)
                ' Columns are assigned by implicit conversion from the row objects, unlike
                ' GetUser, which calls ToString on the string columns.
                objUsers(i).strUID = ds.Tables(0).Rows(i)("UserID")
                objUsers(i).strSiteID = ds.Tables(0).Rows(i)("SiteID")
                objUsers(i).UserName = ds.Tables(0).Rows(i)("UserName")
                objUsers(i).Password = ds.Tables(0).Rows(i)("Password")
                objUsers(i).AccessType = ds.Tables(0).Rows(i)("AccessType")
                objUsers(i).UserType = ds.Tables(0).Rows(i)("UserType")
                objUsers(i).Reports = ds.Tables(0).Rows(i)("Reports")
                objUsers(i).RFID = ds.Tables(0).Rows(i)("RFID")
            Next

            Return objUsers
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The parameter hides the field of the same name, so only objSecurity.strUID below writes to
    ''' the new object; this instance's UID is untouched.
    ''' </summary>
    Public Function GetUser(ByVal strUID As String) As UserSecurity
        Try
            Dim objSecurity As New UserSecurity(data), ds As DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM Security WHERE UserID = '" + rq(strUID) + "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            ' A missing user raises ApplicationException rather than returning Nothing, so callers
            ' must catch it.
            If ds.Tables(0).Rows.Count = 0 Then
                Throw New ApplicationException("User does not exist!")
            Else
                objSecurity.strUID = ds.Tables(0).Rows(0)("UserID").ToString
                objSecurity.SiteID = ds.Tables(0).Rows(0)("SiteID").ToString
                objSecurity.UserName = ds.Tables(0).Rows(0)("UserName").ToString
                objSecurity.Password = ds.Tables(0).Rows(0)("Password").ToString
                objSecurity.AccessType = CLng(ds.Tables(0).Rows(0)("AccessType").ToString)
                objSecurity.UserType = ds.Tables(0).Rows(0)("UserType")
                objSecurity.Reports = ds.Tables(0).Rows(0)("Reports")
                objSecurity.RFID = ds.Tables(0).Rows(0)("RFID")
            End If
            Return objSecurity

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetUserByRFID(strRFID As String) As UserSecurity
        Try
            Dim objSecurity As New UserSecurity(data), ds As DataSet
            Dim strSQL As String

            ' If several rows share an RFID, only the first returned row is loaded.
            strSQL = "SELECT * FROM Security WHERE RFID = '" + rq(strRFID) + "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If ds.Tables(0).Rows.Count = 0 Then
                Throw New ApplicationException("User does not exist!")
            Else
                objSecurity.strUID = ds.Tables(0).Rows(0)("UserID").ToString
                objSecurity.SiteID = ds.Tables(0).Rows(0)("SiteID").ToString
                objSecurity.UserName = ds.Tables(0).Rows(0)("UserName").ToString
                objSecurity.Password = ds.Tables(0).Rows(0)("Password").ToString
                objSecurity.AccessType = CLng(ds.Tables(0).Rows(0)("AccessType").ToString)
                objSecurity.UserType = ds.Tables(0).Rows(0)("UserType")
                objSecurity.Reports = ds.Tables(0).Rows(0)("Reports")
                objSecurity.RFID = ds.Tables(0).Rows(0)("RFID")
            End If
            Return objSecurity

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetUsers() As UserSecurity()
        Try
            Dim strSQL As String, objSecurity() As UserSecurity = {},
                ds As DataSet
            strSQL = "SELECT * FROM Security"

            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' With no rows, the empty array made above is returned.
            If ds.Tables(0).Rows.Count > 0 Then
                ReDim objSecurity(ds.Tables(0).Rows.Count - 1)
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    ' Each row triggers a second query through GetUser. If a row is deleted
                    ' between the two queries, GetUser throws and the whole call fails.
                    objSecurity(i) = GetUser(ds.Tables(0).Rows(i)("UserID").ToString)
                Next
            End If
            Return objSecurity
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Sub Delete(ByVal User As UserSecurity)
        Try
            Dim strSQL As String, bResult As Boolean
            ' Deletes by the UID of the passed object, not this instance's UID. An object never
            ' saved or loaded has an empty UID.
            strSQL = "DELETE FROM Security WHERE UserID = '" & User.UID & "'"
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bResult Then Throw data.LastDataError.GetException()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The only constructor, so every instance needs a helper before any database method can run.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
End Class
