' Maps rows of the Employers table to objects and handles their create, read, update and delete.
' AddNew and Update write the properties with string-built SQL, and GetEmployer loads one row by
' UID. Find uses the current instance's property values as search criteria, then loads each match
' again through GetEmployer. Delete normally only clears the Active flag, which Find filters on
' unless told to include inactive rows, and UnDelete sets it back. Every query runs through the
' PeldaLinHelper set by the constructor or DataConnection.
Imports System.IO.StringReader
Imports PeldaLin

Public Class Employer
    Private data As PeldaLinHelper

    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum

    Public Enum Sexes
        None = 0
        Male = 1
        Female = 2
    End Enum

    ''' <summary>
    ''' Set only by GetEmployer and by a successful AddNew. Update, Delete and UnDelete use it to
    ''' pick the row.
    ''' </summary>
    Private strUID As String = ""
    Public Property ReferenceUID As String = ""
    Public Property CompanyName As String = ""
    Public Property Address1 As String = ""
    Public Property Address2 As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    ''' <summary>
    ''' OfficePhone and OfficeFax are stored in the columns Office and Fax. The other properties use
    ''' their own names as column names.
    ''' </summary>
    Public Property OfficePhone As String = ""
    Public Property Extension As String = ""
    Public Property OfficeFax As String = ""
    Public Property Email As String = ""
    Public Property Website As String = ""
    Public Property StartDate As Date = Today
    Public Property Position As String = ""
    Public Property Supervisor As String = ""
    Public Property Income As Double = 0
    Public Property PayFrequency As String = ""
    ''' <summary>
    ''' GetEmployer reads Active, but neither AddNew nor Update writes it. In this class the Active
    ''' column changes only through Delete and UnDelete.
    ''' </summary>
    Public Property Active As Boolean = True
    Public Property Notes As String = ""

    ''' <summary>
    ''' Filled only from the LastUsed column in GetEmployer. No method here writes that column.
    ''' </summary>
    Private dtLastUsed As Date

    ''' <summary>
    ''' Lets a caller attach or swap the helper after construction. Every database method reads data
    ''' at the time it is called.
    ''' </summary>
    Public Property DataConnection() As PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal Value As PeldaLinHelper)
            data = Value
        End Set
    End Property

    Public ReadOnly Property LastUsed() As Date
        Get
            Return dtLastUsed
        End Get
    End Property

    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    ' ========================================================================================
    ' Function:		AddNew
    ' Purpose:		Saves the current Employer as a new Employer in the database.
    ' ========================================================================================
    Public Sub AddNew()
        Try
            ' False makes the insert use a fresh GUID instead of the current UID.
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' ========================================================================================
    ' Function:		AddNew
    ' Purpose:		Saves the current Employer as a new Employer in the database.
    ' ========================================================================================
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim sSQL As String = ""
            Dim bSuccess As Boolean
            Dim sUID As String

            ' With OverrideUID True the insert reuses strUID, which is only non-empty after
            ' GetEmployer or an earlier AddNew. Otherwise a new GUID is generated.
            If OverrideUID = False Then
                sUID = System.Guid.NewGuid.ToString()
            Else
                sUID = strUID

            End If

            ' The column list and the value list must stay in the same order, nineteen entries
            ' each. Active and LastUsed are not listed, so the table supplies their values.
            sSQL = ""
            sSQL = sSQL & "INSERT INTO Employers ("
            sSQL = sSQL & "UID"
            sSQL = sSQL & ",ReferenceUID"
            sSQL = sSQL & ",CompanyName"
            sSQL = sSQL & ",Address1"
            sSQL = sSQL & ",Address2"
            sSQL = sSQL & ",City"
            sSQL = sSQL & ",State"
            sSQL = sSQL & ",ZipCode"
            sSQL = sSQL & ",Office"
            sSQL = sSQL & ",Extension"
            sSQL = sSQL & ",Fax"
            sSQL = sSQL & ",Email"
            sSQL = sSQL & ",Website"
            sSQL = sSQL & ",StartDate"
            sSQL = sSQL & ",Position"
            sSQL = sSQL & ",Supervisor"
            sSQL = sSQL & ",Income"
            sSQL = sSQL & ",PayFrequency"
            sSQL = sSQL & ",Notes"
            sSQL = sSQL & ")"
            sSQL = sSQL & " VALUES('" & sUID & "'"
            sSQL = sSQL & ",'" & rq(ReferenceUID) & "'"
            sSQL = sSQL & ",'" & rq(CompanyName) & "'"
            sSQL = sSQL & ",'" & rq(Address1) & "'"
            sSQL = sSQL & ",'" & rq(Address2) & "'"
            sSQL = sSQL & ",'" & rq(City) & "'"
            sSQL = sSQL & ",'" & rq(State) & "'"
            sSQL = sSQL & ",'" & rq(ZipCode) & "'"
            sSQL = sSQL & ",'" & rq(OfficePhone) & "'"
            sSQL = sSQL & ",'" & rq(Extension) & "'"
            sSQL = sSQL & ",'" & rq(OfficeFax) & "'"
            sSQL = sSQL & ",'" & rq(Email) & "'"
            sSQL = sSQL & ",'" & rq(Website) & "'"
            sSQL = sSQL & ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, StartDate) & "'"
            sSQL = sSQL & ",'" & rq(Position) & "'"
            sSQL = sSQL & ",'" & rq(Supervisor) & "'"
            ' Income is the only unquoted value. It uses the invariant culture, so 1234.5 is
            ' written as 1234.5 whatever the current culture.
            sSQL = sSQL & "," & Income.ToString(CultureInfo.InvariantCulture) & ""
            sSQL = sSQL & ",'" & rq(PayFrequency) & "'"
            sSQL = sSQL & ",'" & rq(Notes) & "'"
            sSQL = sSQL & ")"


            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, sSQL)

            If bSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            ' UID is stored only after the insert succeeds, so a failed insert leaves the
            ' instance's UID as it was.
            strUID = sUID
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' ========================================================================================
    ' Function:		Update
    ' Purpose:		Updates the current Employer.
    ' ========================================================================================
    Public Sub Update()
        Try
            Dim sSQL As String = ""
            Dim bSuccess As Boolean

            sSQL = ""
            ' Rewrites every column except UID, Active and LastUsed for the row matching the
            ' current UID. It therefore needs an instance loaded by GetEmployer or saved by
            ' AddNew.
            sSQL = "UPDATE Employers SET ReferenceUID = '" & rq(ReferenceUID) & "'"
            sSQL = sSQL & ",CompanyName = '" & rq(CompanyName) & "'"
            sSQL = sSQL & ",Address1 = '" & rq(Address1) & "'"
            sSQL = sSQL & ",Address2 = '" & rq(Address2) & "'"
            sSQL = sSQL & ",City = '" & rq(City) & "'"
            sSQL = sSQL & ",State = '" & rq(State) & "'"
            sSQL = sSQL & ",ZipCode = '" & rq(ZipCode) & "'"
            sSQL = sSQL & ",Office = '" & rq(OfficePhone) & "'"
            sSQL = sSQL & ",Extension = '" & rq(Extension) & "'"
            sSQL = sSQL & ",Fax = '" & rq(OfficeFax) & "'"
            sSQL = sSQL & ",Email = '" & rq(Email) & "'"
            sSQL = sSQL & ",Website = '" & rq(Website) & "'"
            sSQL = sSQL & ",StartDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, StartDate) & "'"
            sSQL = sSQL & ",Position = '" & rq(Position) & "'"
            sSQL = sSQL & ",Supervisor = '" & rq(Supervisor) & "'"
            sSQL = sSQL & ",Income = " & Income.ToString(CultureInfo.InvariantCulture) & ""
            sSQL = sSQL & ",PayFrequency = '" & rq(PayFrequency) & "'"
            sSQL = sSQL & ",Notes = '" & rq(Notes) & "'"
            sSQL = sSQL & " WHERE UID = '" & Me.UID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, sSQL)

            If bSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' ========================================================================================
    ' Function:		Find
    ' Purpose:		Search for Employers matching the search criteria.
    ' ========================================================================================
    Public Function Find() As Employer()
        ' The shorter overloads supply defaults: no sort, ascending, active rows only, and at most
        ' 100 rows.
        Return Find("")
    End Function

    Public Function Find(ByVal OrderBy As String) As Employer()
        Return Find(OrderBy, Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Employer()
        Return Find(OrderBy, Direction, False)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As Employer()
        Return Find(OrderBy, Direction, IncludeInactive, 100)
    End Function

    ''' <summary>
    ''' Takes only the row limit. In the full overload a TopN of 0 lifts the limit, unlike the 100
    ''' the other overloads pass.
    ''' </summary>
    Public Function Find(ByVal TopN As Integer) As Employer()
        Return Find("", Direction.Ascending, False, TopN)
    End Function

    ''' <summary>
    ''' Builds a WHERE clause from this instance's search fields and adds the Active filter unless
    ''' IncludeInactive is True. It checks OrderBy, then loads each matching UID through
    ''' GetEmployer. A result of n rows costs n + 1 queries, plus one more when OrderBy is given.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As Employer()
        Dim ds As New DataSet
        Dim i As Integer
        Dim rv() As Employer
        Dim sSQL As String

        Try
            ' Zero becomes one billion, so TOP still gets a number but in practice has no limit.
            If TopN = 0 Then TopN = 1000000000
            rv = New Employer() {}

            sSQL = ""
            ' Only ReferenceUID, CompanyName, the address fields, OfficePhone and OfficeFax take
            ' part in the search. Extension, Email, Website, StartDate, Position, Supervisor,
            ' Income, PayFrequency and Notes do not.
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "ReferenceUID", Me.ReferenceUID, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyName", Me.CompanyName, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "Address1", Me.Address1, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "Address2", Me.Address2, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "City", Me.City, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "State", Me.State, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "ZipCode", Me.ZipCode, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "Office", Me.OfficePhone, DataType.oString)
            sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "Fax", Me.OfficeFax, DataType.oString)
            If IncludeInactive = False Then
                sSQL = sSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, DataType.oNumber)
            End If

            ' When no fragment was produced the statement has no WHERE, e.g. SELECT TOP 100 * FROM
            ' Employers.
            If sSQL <> "" Then
                sSQL = "SELECT TOP " & TopN & " * FROM Employers WHERE " & sSQL
            Else
                sSQL = "SELECT TOP " & TopN & " * FROM Employers " & sSQL
            End If

            ' Remove any trailing "AND" at end of SQL Statement
            If sSQL.IndexOf("AND") <> -1 Then
                ' LastIndexOf finds the start of the final AND, and Substring(0, index - 1) also
                ' drops the character before it. A statement ending in " AND" therefore loses both
                ' the word and the space before it. The test looks for AND anywhere, but the cut
                ' is made at the last occurrence.
                sSQL = sSQL.Substring(0, sSQL.LastIndexOf("AND") - 1)
            End If

            If OrderBy <> "" Then
                ' OrderBy is spliced into the SQL as text, so it is first checked against the
                ' table's real column names.
                If Not IsEmployerColumnList(OrderBy) Then
                    Throw New ArgumentException("The sort order must name columns of the Employers table.", "OrderBy")
                End If
                ' The direction word is added once after the whole list, so with several columns
                ' SQL applies it only to the last one. For example, "City, State" descending gives
                ' ORDER BY City, State DESC.
                Select Case Direction
                    Case Direction.Ascending
                        sSQL = sSQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        sSQL = sSQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If

            ds = data.ExecuteDataset(data.GetConnectionString, sSQL)

            ' ReDim to Count - 1 gives an empty array when there are no rows, so Find returns an
            ' empty array rather than Nothing.
            ReDim rv(ds.Tables(0).Rows.Count - 1)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                rv(i) = New Employer(data)
                rv(i) = GetEmployer(ds.Tables(0).Rows(i)("UID"))
            Next

            Return rv
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gets the Employers schema with a query whose WHERE 1 = 0 returns no rows but the full column
    ''' set. Every comma-separated name must then be one of those columns. One pair of surrounding
    ''' brackets is stripped first, so "CompanyName, [City]" passes. "City DESC" fails, as does a
    ''' list with an empty part such as "City,".
    ''' </summary>
    Private Function IsEmployerColumnList(ByVal Columns As String) As Boolean
        Dim dsSchema As DataSet = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Employers WHERE 1 = 0")

        For Each sPart As String In Columns.Split(","c)
            Dim sName As String = sPart.Trim()
            If sName.Length >= 2 AndAlso sName.StartsWith("[") AndAlso sName.EndsWith("]") Then
                sName = sName.Substring(1, sName.Length - 2)
            End If
            If sName = "" OrElse Not dsSchema.Tables(0).Columns.Contains(sName) Then
                Return False
            End If
        Next

        Return True
    End Function

    ' ========================================================================================
    ' Function:		GetEmployer
    ' Purpose:		Retrieves an Employer by UID.
    ' ========================================================================================
    Public Function GetEmployer(ByVal strUID As String) As Employer
        Dim ds As New DataSet
        Dim rv As New Employer(data)
        Dim sSQL As String

        Try
            ' TOP 1 limits the read to one row. When no row matches, the method returns Nothing
            ' rather than an empty Employer.
            sSQL = "SELECT TOP 1 * FROM Employers WHERE UID = '" & rq(strUID) & "'"

            ds = data.ExecuteDataset(data.GetConnectionString, sSQL)

            If ds.Tables(0).Rows.Count = 0 Then Return Nothing

            ' The first twelve fields go through ToString, so a database null becomes an empty
            ' string. The fields after Email are assigned straight from the row.
            rv.strUID = ds.Tables(0).Rows(0).Item("UID").ToString
            rv.ReferenceUID = ds.Tables(0).Rows(0).Item("ReferenceUID").ToString
            rv.CompanyName = ds.Tables(0).Rows(0).Item("CompanyName").ToString
            rv.Address1 = ds.Tables(0).Rows(0).Item("Address1").ToString
            rv.Address2 = ds.Tables(0).Rows(0).Item("Address2").ToString
            rv.City = ds.Tables(0).Rows(0).Item("City").ToString
            rv.State = ds.Tables(0).Rows(0).Item("State").ToString
            rv.ZipCode = ds.Tables(0).Rows(0).Item("ZipCode").ToString
            rv.OfficePhone = ds.Tables(0).Rows(0).Item("Office").ToString
            rv.Extension = ds.Tables(0).Rows(0).Item("Extension").ToString
            rv.OfficeFax = ds.Tables(0).Rows(0).Item("Fax").ToString
            rv.Email = ds.Tables(0).Rows(0).Item("Email").ToString
            rv.Website = ds.Tables(0).Rows(0).Item("Website")
            ' A null StartDate leaves the new instance's default of today's date.
            If Not IsDBNull(ds.Tables(0).Rows(0).Item("StartDate")) Then
                rv.StartDate = ds.Tables(0).Rows(0).Item("StartDate")
            End If
            rv.Position = ds.Tables(0).Rows(0).Item("Position")
            rv.Supervisor = ds.Tables(0).Rows(0).Item("Supervisor")
            rv.Income = ds.Tables(0).Rows(0).Item("Income")
            rv.PayFrequency = ds.Tables(0).Rows(0).Item("PayFrequency")
            rv.Notes = ds.Tables(0).Rows(0).Item("Notes")
            rv.dtLastUsed = ds.Tables(0).Rows(0).Item("LastUsed")
            ' Convert.ToBoolean turns a numeric 0 or 1 from the Active column into False or True.
            rv.Active = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))

            Return rv
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' ========================================================================================
    ' Function:		Delete
    ' Purpose:		Deletes the current Employer.
    '
    ' Comments:		By default, the Employer is just flagged as a deleted Employer.
    '				You may call the function using the MakePermanent argument to actually
    '				delete the Employer from the system completely.
    ' ========================================================================================
    Public Sub Delete()
        Try
            Delete(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' MakePermanent True removes the row. False only sets Active to 0, which hides the employer
    ''' from Find's default search until UnDelete sets it back to 1.
    ''' </summary>
    Public Sub Delete(ByVal MakePermanent As Boolean)
        Try
            Dim sSQL As String = ""
            Dim bSuccess As Boolean

            sSQL = ""

            If MakePermanent = True Then
                sSQL = "DELETE FROM Employers WHERE UID = '" & strUID & "'"
            Else
                sSQL = "UPDATE Employers SET Active = 0 WHERE UID = '" & strUID & "'"
            End If

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, sSQL)

            If bSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reverses a soft delete for the row with this instance's UID. It cannot restore a row removed
    ''' with MakePermanent.
    ''' </summary>
    Public Sub UnDelete()
        Try
            Dim sSQL As String = ""
            Dim bSuccess As Boolean

            sSQL = ""
            sSQL = "UPDATE Employers SET Active = 1 WHERE UID = '" & strUID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, sSQL)

            If bSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' ========================================================================================
    ' Function:		New
    ' Purpose:		Prepares the current instance of this class.
    ' ========================================================================================
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        ' Find and GetEmployer hand this same helper to every Employer they create.
        data = DataObject
    End Sub
End Class
