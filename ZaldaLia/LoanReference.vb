' Maps rows of the LoanReferences table to objects and saves them with SQL text built by hand and
' run through a PeldaLin.PeldaLinHelper. An instance serves both as a record and as a search
' template. Find reads the filled-in properties as filters, collects the matching UIDs, and loads
' each match through GetLoanReference. GetLoanReference and a successful AddNew are the only
' places that set the private UID, and Update, Delete and UnDelete all match rows on it. The
' helper must be supplied through the constructor or DataConnection before any database call.
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.SqlClient
Imports ZaldaLia.Main

Public Class LoanReference
    ''' <summary>
    ''' Helper used for every query and command. It stays Nothing after the parameterless
    ''' constructor until DataConnection is set.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper
    ''' <summary>
    ''' Row key behind the read-only UID property. It stays empty until AddNew succeeds or
    ''' GetLoanReference fills it on a loaded copy.
    ''' </summary>
    Private strUID As String = ""

    ''' <summary>
    ''' Written by AddNew and usable as a Find filter, but Update never writes it, so changing it on
    ''' a saved record has no effect in the table.
    ''' </summary>
    Public Property ReferenceUID As String = ""
    Public Property FirstName As String = ""
    Public Property LastName As String = ""
    Public Property MiddleInitial As String = ""
    Public Property Address1 As String = ""
    Public Property Address2 As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    Public Property HomePhone As String = ""
    Public Property WorkPhone As String = ""
    Public Property CellPhone As String = ""
    Public Property Email As String = ""
    Public Property Relationship As String = ""
    ''' <summary>
    ''' Neither AddNew nor Update writes this value. The stored flag changes only through
    ''' Delete(False), which clears it, and UnDelete, which sets it.
    ''' </summary>
    Public Property Active As Boolean = True
    Public Property Notes As String = ""

    Public Property DataConnection As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(value As PeldaLin.PeldaLinHelper)
            data = value
        End Set
    End Property

  ''' <summary>
  ''' Filled only when a record is loaded by GetLoanReference. No method here writes the LastUsed
  ''' column.
  ''' </summary>
  Private dtLastUsed As DateTime

    Public ReadOnly Property LastUsed As DateTime
        Get
            Return dtLastUsed
        End Get
    End Property

    Public ReadOnly Property UID As String
        Get
            Return strUID
        End Get
    End Property

    ''' <summary>
    ''' Always inserts under a freshly generated GUID.
    ''' </summary>
    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Passing True inserts under the current UID instead. That UID is empty unless the object was
    ''' loaded or already inserted.
    ''' </summary>
    Public Sub AddNew(OverrideUID As Boolean)
        Try
            Dim strSQL As String
            Dim bResult As Boolean
            Dim strNewUID As String

            If Not OverrideUID Then
                strNewUID = Guid.NewGuid.ToString
            Else
                strNewUID = strUID
            End If

            strSQL = ""
            strSQL &= "INSERT INTO LoanReferences ("
            strSQL &= "UID"
            strSQL &= ",ReferenceUID"
            strSQL &= ",First"
            strSQL &= ",MI"
            strSQL &= ",Last"
            strSQL &= ",Address1"
            strSQL &= ",Address2"
            strSQL &= ",City"
            strSQL &= ",State"
            strSQL &= ",ZipCode"
            strSQL &= ",Phone"
            strSQL &= ",Work"
            strSQL &= ",Cell"
            strSQL &= ",Email"
            strSQL &= ",Relationship"
            strSQL &= ",Notes"
            strSQL &= ")"
            ' The value order must match the column list above. HomePhone goes to Phone, WorkPhone
            ' to Work and CellPhone to Cell.
            strSQL &= " VALUES('" & rq(strNewUID) & "'"
            strSQL &= ",'" & rq(ReferenceUID) & "'"
            strSQL &= ",'" & rq(FirstName) & "'"
            strSQL &= ",'" & rq(MiddleInitial) & "'"
            strSQL &= ",'" & rq(LastName) & "'"
            strSQL &= ",'" & rq(Address1) & "'"
            strSQL &= ",'" & rq(Address2) & "'"
            strSQL &= ",'" & rq(City) & "'"
            strSQL &= ",'" & rq(State) & "'"
            strSQL &= ",'" & rq(ZipCode) & "'"
            strSQL &= ",'" & rq(HomePhone) & "'"
            strSQL &= ",'" & rq(WorkPhone) & "'"
            strSQL &= ",'" & rq(CellPhone) & "'"
            strSQL &= ",'" & rq(Email) & "'"
            strSQL &= ",'" & rq(Relationship) & "'"
            strSQL &= ",'" & rq(Notes) & "'"
            strSQL &= ")"

            ' The helper returns False instead of throwing, so its stored last error is turned
            ' into an exception here.
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bResult Then
                Throw data.LastDataError.GetException
            Else
                ' The new key is kept only after a successful insert, so a failed insert leaves
                ' UID unchanged.
                strUID = strNewUID
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Update()
        Try
            Dim strSQL As String
            Dim bResult As Boolean

            strSQL = ""
            ' UID is both set and matched, so it never changes. ReferenceUID, Active and LastUsed
            ' are left as stored.
            strSQL = "UPDATE LoanReferences SET UID = '" & rq(UID) & "'"
            strSQL &= ",First = '" & rq(FirstName) & "'"
            strSQL &= ",MI = '" & rq(MiddleInitial) & "'"
            strSQL &= ",Last = '" & rq(LastName) & "'"
            strSQL &= ",Address1 = '" & rq(Address1) & "'"
            strSQL &= ",Address2 = '" & rq(Address2) & "'"
            strSQL &= ",City = '" & rq(City) & "'"
            strSQL &= ",State = '" & rq(State) & "'"
            strSQL &= ",ZipCode = '" & rq(ZipCode) & "'"
            strSQL &= ",Phone = '" & rq(HomePhone) & "'"
            strSQL &= ",Work = '" & rq(WorkPhone) & "'"
            strSQL &= ",Cell = '" & rq(CellPhone) & "'"
            strSQL &= ",Email = '" & rq(Email) & "'"
            strSQL &= ",Relationship = '" & rq(Relationship) & "'"
            strSQL &= ",Notes = '" & rq(Notes) & "'"
            ' With an empty UID, the statement targets rows whose UID is empty.
            strSQL &= " WHERE UID = '" & rq(UID) & "'"

            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bResult Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Any other value passed to Find adds no ORDER BY clause.
    ''' </summary>
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum


    ''' <summary>
    ''' Each shorter overload fills defaults for the next: no ordering, ascending, active rows only,
    ''' and at most 100 rows.
    ''' </summary>
    Public Function Find() As LoanReference()
        Return Find("")
    End Function

    Public Function Find(OrderBy As String) As LoanReference()
        Return Find(OrderBy, LoanReference.Direction.Ascending)
    End Function

    Public Function Find(OrderBy As String, Direction As Direction) As LoanReference()
        Return Find(OrderBy, Direction, False)
    End Function

    Public Function Find(OrderBy As String, Direction As Direction, IncludeInactive As Boolean) As LoanReference()
        Return Find(OrderBy, Direction, IncludeInactive, 100)
    End Function

    ''' <summary>
    ''' Skips ordering. A TopN of 0 lifts the row limit.
    ''' </summary>
    Public Function Find(TopN As Integer) As LoanReference()
        Return Find("", LoanReference.Direction.Ascending, False, TopN)
    End Function

    Public Function Find(OrderBy As String, Direction As Direction, IncludeInactive As Boolean, TopN As Integer) As LoanReference()
        Try
            ' Zero is treated as effectively unlimited by substituting one billion for the TOP
            ' count.
            If TopN = 0 Then TopN = 1000000000
            Dim aList As LoanReference() = {}
            Dim strSQL As String = ""
            ' Each property of this instance becomes a filter fragment for its column. Email,
            ' Relationship and Notes are never filtered.
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "ReferenceUID", ReferenceUID, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "First", FirstName, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "MI", MiddleInitial, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Last", LastName, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Address1", Address1, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Address2", Address2, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "City", City, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "State", State, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "ZipCode", ZipCode, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Phone", HomePhone, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Work", WorkPhone, DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Cell", CellPhone, DataType.oString)
            ' Unless inactive rows are requested, adds a numeric condition Active = 1, so
            ' soft-deleted references are hidden.
            If Not IncludeInactive Then strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, DataType.oNumber)
            ' The statement gets a WHERE clause only if at least one fragment produced text.
            If strSQL <> "" Then
                strSQL = "SELECT TOP " & TopN.ToString & " * FROM LoanReferences WHERE " & strSQL
            Else
                strSQL = "SELECT TOP " & TopN.ToString & " * FROM LoanReferences " & strSQL
            End If
            ' If "AND" appears anywhere, everything from one character before its last occurrence
            ' is cut off. This removes the connector left after the final condition.
            If strSQL.indexof("AND") <> -1 Then strSQL = strSQL.Substring(0, strSQL.lastindexof("AND") - 1)
            If OrderBy <> "" Then
                ' Only letters, digits, underscores, whitespace, dots, commas and square brackets
                ' are accepted. The sort text is pasted into the statement as is.
                If Not Regex.IsMatch(OrderBy, "^[\w\s\.,\[\]]+$") Then
                    Throw New ArgumentException("Invalid sort column.", "OrderBy")
                End If
                Select Case Direction
                    Case LoanReference.Direction.Ascending
                        strSQL &= " ORDER BY " & OrderBy & " ASC"
                    Case LoanReference.Direction.Descending
                        strSQL &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' With zero rows the bound is -1, which yields an empty array rather than Nothing.
            ReDim aList(ds.Tables(0).Rows.Count - 1)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                aList(i) = New LoanReference(data)
                ' Each match is reloaded by its UID, which costs one extra query per row. An entry
                ' is Nothing if that row no longer exists when it is reloaded.
                aList(i) = GetLoanReference(ds.Tables(0).Rows(i)("UID"))
            Next
            Return aList

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new object that shares this instance's helper. This instance is left unchanged,
    ''' and Nothing is returned when no row matches.
    ''' </summary>
    Public Function GetLoanReference(strUID As String) As LoanReference
        Try
            Dim oReference As New LoanReference(data)
            Dim strSQL As String
            Dim ds As DataSet

            ' Looks up by the parameter, not by the field of the same name.
            strSQL = "SELECT TOP 1 * FROM LoanReferences WHERE UID = '" & rq(strUID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing

            ' Sets the private key directly, because the UID property is read-only.
            oReference.strUID = ds.Tables(0).Rows(0).Item("UID").ToString
            oReference.ReferenceUID = ds.Tables(0).Rows(0).Item("ReferenceUID").ToString
            oReference.FirstName = ds.Tables(0).Rows(0).Item("First").ToString
            oReference.MiddleInitial = ds.Tables(0).Rows(0).Item("MI").ToString
            oReference.LastName = ds.Tables(0).Rows(0).Item("Last").ToString
            oReference.Address1 = ds.Tables(0).Rows(0).Item("Address1").ToString
            oReference.Address2 = ds.Tables(0).Rows(0).Item("Address2").ToString
            oReference.City = ds.Tables(0).Rows(0).Item("City").ToString
            oReference.State = ds.Tables(0).Rows(0).Item("State").ToString
            oReference.ZipCode = ds.Tables(0).Rows(0).Item("ZipCode").ToString
            oReference.HomePhone = ds.Tables(0).Rows(0).Item("Phone").ToString
            oReference.WorkPhone = ds.Tables(0).Rows(0).Item("Work").ToString
            oReference.CellPhone = ds.Tables(0).Rows(0).Item("Cell").ToString
            oReference.Email = ds.Tables(0).Rows(0).Item("Email").ToString
            oReference.Relationship = ds.Tables(0).Rows(0).Item("Relationship").ToString
            oReference.Notes = ds.Tables(0).Rows(0).Item("Notes")
            oReference.dtLastUsed = ds.Tables(0).Rows(0).Item("LastUsed")
            ' Convert.ToBoolean turns a numeric column into a flag: 0 gives False and any other
            ' number gives True.
            oReference.Active = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))

            Return oReference

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Defaults to the soft delete, which keeps the row.
    ''' </summary>
    Public Sub Delete()
        Try
            Delete(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True removes the row for good. False only clears Active, so UnDelete can restore it and Find
    ''' skips it unless IncludeInactive is set.
    ''' </summary>
    Public Sub Delete(MakePermanent As Boolean)
        Try
            Dim strSQL As String
            Dim bResult As Boolean

            strSQL = ""
            If MakePermanent Then
                strSQL = "DELETE FROM LoanReferences WHERE UID = '" & rq(strUID) & "'"
            Else
                strSQL = "UPDATE LoanReferences SET Active = 0 WHERE UID = '" & rq(strUID) & "'"
            End If

            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bResult Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets Active back to 1 for the row with this object's UID. It works on rows removed by either
    ''' Delete overload, but a row deleted with MakePermanent no longer exists and nothing is
    ''' restored.
    ''' </summary>
    Public Sub UnDelete()
        Try
            Dim strSQL As String
            Dim bResult As Boolean

            strSQL = ""
            strSQL = "UPDATE LoanReferences SET Active = 1 WHERE UID = '" & rq(strUID) & "'"

            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bResult Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the helper unset, so DataConnection must be assigned before any database method is
    ''' called.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Lets every object created inside Find and GetLoanReference reuse the same helper.
    ''' </summary>
    Public Sub New(DataObject As PeldaLin.PeldaLinHelper)
        data = DataObject
    End Sub
End Class
