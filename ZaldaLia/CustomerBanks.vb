' Maps rows of the CustBanks table to CustomerBanks objects and writes them back through the
' PeldaLinHelper held in data. The filter properties set on an instance drive Find, which builds
' one SELECT from them and returns a new instance per row, each sharing the same data object.
' GetCustomerBank loads a single row either by UID or by customer, routing number and account
' number. AddNew, Update, Delete and UnDelete build SQL from the instance's fields and act on the
' row whose UID it holds, so it should first be loaded or inserted.
Imports System.Runtime.Serialization.Formatters.Binary
Imports PeldaLin
Imports System.Data.SqlClient
Imports System.Security.Cryptography

<Serializable()> Public Class CustomerBanks
    Private data As PeldaLinHelper
    Private strUID As String
    Private strCustomerID As String
    Private strCompanyID As String
    Private strBankID As String
    Private strAcctNo As String
    ''' <summary>
    ''' Defaults to ActiveOnly, so a Find with no other setup adds an Active = 1 condition and
    ''' returns only active rows.
    ''' </summary>
    Private intBankType As Integer = BankTypes.ActiveOnly
    Private strMemo As String
    ''' <summary>
    ''' Written into the INSERT as a bare number; no load method reads it back from a row.
    ''' </summary>
    Private bDummyMode As Integer
    ''' <summary>
    ''' Set from the row's Active column on load; Delete and UnDelete change the stored row but
    ''' leave this field as it was.
    ''' </summary>
    Private bActive As Boolean = True

    ''' <summary>
    ''' Filled only from loaded rows; no write method in this class stores it.
    ''' </summary>
    Private dtLastUsed As DateTime
    Public Property MakerID As String
    ''' <summary>
    ''' Filled by Find only when it orders by a joined column, holding that row's customer, company
    ''' or bank name.
    ''' </summary>
    Public Property OrderByFieldValue As String

    Public Property DataConnection() As PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal value As PeldaLinHelper)
            data = value
        End Set
    End Property

    Public ReadOnly Property LastUsed() As DateTime
        Get
            Return dtLastUsed
        End Get
    End Property

    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    Public Property CustomerID() As String
        Get
            Return strCustomerID
        End Get
        Set(ByVal value As String)
            strCustomerID = value
        End Set
    End Property

    Public Property CompanyID() As String
        Get
            Return strCompanyID
        End Get
        Set(ByVal value As String)
            strCompanyID = value
        End Set
    End Property

    Public Property BankID() As String
        Get
            Return strBankID
        End Get
        Set(ByVal value As String)
            strBankID = value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return strAcctNo
        End Get
        Set(ByVal value As String)
            strAcctNo = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as an Integer, so the enum values 1 and 0 line up with the table's Active column.
    ''' </summary>
    Public Property BankType() As BankTypes
        Get
            Return intBankType
        End Get
        Set(ByVal value As BankTypes)
            intBankType = value
        End Set
    End Property

    Public Property Memo() As String
        Get
            Return strMemo
        End Get
        Set(ByVal value As String)
            strMemo = value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return bActive
        End Get
        Set(ByVal value As Boolean)
            bActive = value
        End Set
    End Property

    Public Property DummyMode As Integer
        Get
            Return bDummyMode
        End Get
        Set(value As Integer)
            bDummyMode = value
        End Set
    End Property

    ''' <summary>
    ''' Find() calls Find(False), which calls the full overload with no ordering, no row limit and
    ''' the BankType filter.
    ''' </summary>
    Public Function Find() As CustomerBanks()
        Return Find(False)

    End Function

    ''' <summary>
    ''' Limits the row count but keeps unordered output and the BankType filter.
    ''' </summary>
    Public Function Find(ByVal TopN As Integer) As CustomerBanks()
        Return Find(OrderByTypes.None, Direction.Ascending, False, TopN)
    End Function

    Public Function Find(ByVal IncludeInactive As Boolean) As CustomerBanks()
        Return Find(OrderByTypes.None, Direction.Ascending, IncludeInactive, 0)
    End Function

    Public Function Find(ByVal OrderBy As OrderByTypes, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As CustomerBanks()
        Return Find(OrderBy, Direction, IncludeInactive, 0)
    End Function

    ''' <summary>
    ''' A TopN of 0 means no practical limit, and IncludeInactive overrides BankType for this call
    ''' only.
    ''' </summary>
    Public Function Find(ByVal OrderBy As OrderByTypes, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As CustomerBanks()
        Try
            ' For example, Find(OrderByTypes.Bank, Direction.Ascending, False, 0) runs with TOP
            ' 1000000000.
            If TopN = 0 Then TopN = 1000000000
            Dim ds As DataSet
            Dim arrResults(-1) As CustomerBanks
            Dim i As Integer
            Dim strBase As String = ""
            Dim strOrderBy As String = ""

            ' Each search property is passed with its column, and the fragments are concatenated
            ' in this order to form the condition list.
            strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CustomerID", strCustomerID, DataType.oString, True)
            strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CompanyID", strCompanyID, DataType.oString, True)
            strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.MakerID", MakerID, DataType.oString, True)
            strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.BankID", strBankID, DataType.oString, True)
            strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.AcctNo", strAcctNo, DataType.oString, True)
            ' IncludeInactive widens this search only; the BankType property keeps its value.
            Dim SearchType As BankTypes = If(IncludeInactive, BankTypes.AllBanks, BankType)

            ' AllBanks has no case here, so it adds no Active condition and both active and
            ' inactive rows match.
            Select Case SearchType
                Case BankTypes.ActiveOnly
                    strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.Active", 1, DataType.oNumber)
                Case BankTypes.InactiveOnly
                    ' The inactive case passes the comparison as the text "=0" with the string
                    ' type, unlike the numeric 1 above.
                    strBase &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.Active", "=0", DataType.oString, True)
            End Select

            strOrderBy = ""
            Select Case OrderBy
                Case OrderByTypes.None
                    ' With nothing built, the statement has no WHERE at all.
                    If strBase = "" Then
                        strBase = "SELECT TOP " & TopN & " * FROM CustBanks "
                    Else
                        strBase = "SELECT TOP " & TopN & " * FROM CustBanks WHERE " & strBase
                    End If
                Case OrderByTypes.Customer
                    ' The join variants add WHERE; it is dropped below when no condition was built.
                    strBase = "SELECT TOP " & TopN & " CustBanks.UID, CustBanks.CustomerID, CustBanks.CompanyID, CustBanks.MakerID, CustBanks.BankID, CustBanks.AcctNo, CustBanks.Active, CustBanks.Memo, CustBanks.LastUsed, CustomerLast, CustomerFirst FROM CustBanks" & _
                              " INNER JOIN Customers ON Customers.CustomerID = CustBanks.CustomerID" & _
                              " WHERE " & strBase
                    ' Customer ordering sorts on the last name; the first name is also selected
                    ' for the fallback used in the row loop.
                    strOrderBy = "CustomerLast"
                Case OrderByTypes.Company
                    strBase = "SELECT TOP " & TopN & " CustBanks.UID, CustBanks.CustomerID, CustBanks.CompanyID, CustBanks.MakerID, CustBanks.BankID, CustBanks.AcctNo, CustBanks.Active, CustBanks.Memo, CustBanks.LastUsed, CompanyName FROM CustBanks" & _
                              " INNER JOIN Company ON Company.CompanyID = CustBanks.CompanyID" & _
                              " WHERE " & strBase
                    strOrderBy = "CompanyName"
                Case OrderByTypes.Maker
                    ' Company is joined under the alias Maker on MakerID, so CompanyName here is
                    ' the maker's name, not the row's CompanyID company.
                    strBase = "SELECT TOP " & TopN & " CustBanks.UID, CustBanks.CustomerID, CustBanks.CompanyID, CustBanks.MakerID, CustBanks.BankID, CustBanks.AcctNo, CustBanks.Active, CustBanks.Memo, CustBanks.LastUsed, CompanyName FROM CustBanks" & _
                              " INNER JOIN Company AS Maker ON Maker.CompanyID = CustBanks.MakerID" & _
                              " WHERE " & strBase
                    strOrderBy = "CompanyName"
                Case OrderByTypes.Bank
                    strBase = "SELECT TOP " & TopN & " CustBanks.UID, CustBanks.CustomerID, CustBanks.CompanyID, CustBanks.MakerID, CustBanks.BankID, CustBanks.AcctNo, CustBanks.Active, CustBanks.Memo, CustBanks.LastUsed, BankName FROM CustBanks" & _
                              " INNER JOIN Banks ON Banks.BankID = CustBanks.BankID" & _
                              " WHERE " & strBase
                    strOrderBy = "BankName"
            End Select
            ' " WHERE " is 7 characters, so when no condition was built the join variants end
            ' right after the table joins.
            If strBase.EndsWith(" WHERE ") Then strBase = strBase.Substring(0, strBase.Length - 7)
            ' Everything from the space before the last "AND" to the end is removed, closing the
            ' condition list before ORDER BY is appended.
            If strBase.IndexOf("AND") <> -1 Then
                strBase = strBase.Substring(0, strBase.LastIndexOf("AND") - 1)
            End If
            ' Only the join variants set strOrderBy, so OrderByTypes.None gives rows in whatever
            ' order the database returns.
            If strOrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        strBase &= " ORDER BY " & strOrderBy & " ASC"
                    Case Direction.Descending
                        strBase &= " ORDER BY " & strOrderBy & " DESC"
                End Select
            End If
            ' The first table of the returned DataSet is read below.
            ds = data.ExecuteDataset(data.GetConnectionString, strBase)

            ' With zero rows this is ReDim arrResults(-1), so the caller gets an empty array, not
            ' Nothing.
            ReDim arrResults(ds.Tables(0).Rows.Count - 1)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Each result shares this instance's data object; the filter values set on the
                ' searching instance are not copied.
                arrResults(i) = New CustomerBanks(data)
                arrResults(i).strUID = ds.Tables(0).Rows(i)("UID")
                arrResults(i).CustomerID = ds.Tables(0).Rows(i)("CustomerID")
                arrResults(i).CompanyID = ds.Tables(0).Rows(i)("CompanyID")
                arrResults(i).BankID = ds.Tables(0).Rows(i)("BankID")
                arrResults(i).AccountNumber = ds.Tables(0).Rows(i)("AcctNo")
                ' The row's Active value (1 or 0) is stored in BankType as ActiveOnly or
                ' InactiveOnly, and in the Active property.
                arrResults(i).BankType = ds.Tables(0).Rows(i)("Active")
                ' A row with Active = 1 gives BankType ActiveOnly and Active True; 0 gives
                ' InactiveOnly and False.
                arrResults(i).bActive = Convert.ToBoolean(ds.Tables(0).Rows(i)("Active"))
                arrResults(i).Memo = ds.Tables(0).Rows(i)("Memo")
                arrResults(i).dtLastUsed = ds.Tables(0).Rows(i)("LastUsed")
                arrResults(i).MakerID = ds.Tables(0).Rows(i)("MakerID")
                ' A customer with an empty last name gets the first name as OrderByFieldValue;
                ' every other ordering copies the sorted column.
                If strOrderBy = "CustomerLast" Then
                    If ds.Tables(0).Rows(i)("CustomerLast") = "" Then
                        If strOrderBy <> "" Then arrResults(i).OrderByFieldValue = ds.Tables(0).Rows(i)("CustomerFirst")
                    Else
                        If strOrderBy <> "" Then arrResults(i).OrderByFieldValue = ds.Tables(0).Rows(i)("CustomerLast")
                    End If
                Else
                    If strOrderBy <> "" Then arrResults(i).OrderByFieldValue = ds.Tables(0).Rows(i)(strOrderBy)
                End If
            Next
            Return arrResults
        Catch ex As Exception
            ' Any failure in building, querying or reading rows is rethrown to the caller.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a new instance, or Nothing when no row has this UID; the calling instance's fields
    ''' stay as they were.
    ''' </summary>
    Public Function GetCustomerBank(ByVal UID As String) As CustomerBanks
        Try
            Dim ds As DataSet
            Dim cb As New CustomerBanks(data)
            Dim strBase As String = "SELECT TOP 1 * FROM CustBanks WHERE UID = '" & rq(UID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strBase)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing
            ' UID and the ID columns go through ToString, while Memo, LastUsed and MakerID are
            ' assigned from the raw column values.
            cb.strUID = ds.Tables(0).Rows(0)("UID").ToString
            cb.CustomerID = ds.Tables(0).Rows(0)("CustomerID").ToString
            cb.CompanyID = ds.Tables(0).Rows(0)("CompanyID").ToString
            cb.BankID = ds.Tables(0).Rows(0)("BankID").ToString
            cb.AccountNumber = ds.Tables(0).Rows(0)("AcctNo").ToString
            cb.BankType = ds.Tables(0).Rows(0)("Active")
            cb.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0)("Active"))
            cb.Memo = ds.Tables(0).Rows(0)("Memo")
            cb.dtLastUsed = ds.Tables(0).Rows(0)("LastUsed")
            cb.MakerID = ds.Tables(0).Rows(0)("MakerID")
            Return cb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Matches on the bank's routing number rather than BankID, so the Banks and Customers tables
    ''' must both have matching rows.
    ''' </summary>
    Public Function GetCustomerBank(ByVal CustomerID As String, ByVal RoutingNumber As String, ByVal AccountNumber As String) As CustomerBanks
        Try
            Dim ds As DataSet
            Dim cb As New CustomerBanks(data)
            ' SELECT * over three tables; the fields below are read by column name from the single
            ' returned row.
            Dim strBase As String = "SELECT TOP 1 * FROM CustBanks" & _
                                    " INNER JOIN Banks ON CustBanks.BankID = Banks.BankID" & _
                                    " INNER JOIN Customers ON Customers.CustomerID = CustBanks.CustomerID" & _
                                    " WHERE Banks.RoutingNo = '" & rq(RoutingNumber) & "' AND CustBanks.AcctNo = '" & rq(AccountNumber) & "' AND Customers.CustomerID = '" & rq(CustomerID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strBase)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing
            cb.strUID = ds.Tables(0).Rows(0)("UID").ToString
            cb.CustomerID = ds.Tables(0).Rows(0)("CustomerID").ToString
            cb.CompanyID = ds.Tables(0).Rows(0)("CompanyID").ToString
            cb.BankID = ds.Tables(0).Rows(0)("BankID").ToString
            cb.AccountNumber = ds.Tables(0).Rows(0)("AcctNo").ToString
            cb.BankType = ds.Tables(0).Rows(0)("Active")
            cb.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0)("Active"))
            cb.Memo = ds.Tables(0).Rows(0)("Memo")
            cb.dtLastUsed = ds.Tables(0).Rows(0)("LastUsed")
            cb.MakerID = ds.Tables(0).Rows(0)("MakerID")
            Return cb
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' With OverrideUID True the UID already in this instance is inserted; otherwise a fresh GUID
    ''' string is used.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            ' This local shadows the field, so the field is reached as Me.strUID.
            Dim strUID As String
            If OverrideUID = False Then
                strUID = System.Guid.NewGuid.ToString
            Else
                strUID = Me.strUID
            End If

            Dim strSQL As String
            Dim bResult As Boolean
            ' Active and LastUsed are not in the column list, so the insert supplies no value for
            ' them.
            strSQL = "INSERT INTO CustBanks (UID, CustomerID, CompanyID, BankID, AcctNo, DummyMode, Memo, MakerID) VALUES('" & rq(strUID) & "','" & rq(strCustomerID) & "','" & rq(strCompanyID) & "','" & rq(strBankID) & "','" & rq(strAcctNo) & "'," & bDummyMode & ",'" & rq(strMemo) & "','" & rq(MakerID) & "')"
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If bResult = False Then
                Throw data.LastDataError.GetException
            End If
            ' The UID is stored only after a successful insert, so a failed AddNew leaves the
            ' instance's previous UID in place.
            Me.strUID = strUID
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only AcctNo, Memo and MakerID are written; CustomerID, CompanyID, BankID and Active keep
    ''' their stored values.
    ''' </summary>
    Public Sub Update()
        Try
            Dim strSQL As String
            Dim bResult As Boolean
            strSQL = "UPDATE CustBanks SET AcctNo = '" & rq(strAcctNo) & "', Memo = '" & rq(strMemo) & "', MakerID = '" & rq(MakerID) & "' WHERE UID = '" & rq(strUID) & "'"
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If bResult = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delete() performs the soft delete of Delete(False).
    ''' </summary>
    Public Sub Delete()
        Try
            Delete(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' MakePermanent True removes the row; False only marks it inactive, so UnDelete can restore
    ''' it.
    ''' </summary>
    Public Sub Delete(ByVal MakePermanent As Boolean)
        Try
            Dim bResult As Boolean
            Dim strSQL As String
            If MakePermanent = True Then
                strSQL = "DELETE FROM CustBanks WHERE UID = '" & rq(strUID) & "'"
            Else
                ' An inactive row drops out of a Find with the default ActiveOnly filter but still
                ' loads through GetCustomerBank.
                strSQL = "UPDATE CustBanks SET Active = 0 WHERE UID = '" & rq(strUID) & "'"
            End If
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If bResult = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets Active back to 1 for this UID, reversing a non-permanent Delete.
    ''' </summary>
    Public Sub UnDelete()
        Try
            Dim bResult As Boolean
            Dim strSQL As String
            strSQL = "UPDATE CustBanks SET Active = 1 WHERE UID = '" & rq(strUID) & "'"
            bResult = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If bResult = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Every query and write goes through data, so the object passed here must be usable before any
    ''' Find, load or write.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub

    ''' <summary>
    ''' Chooses which table Find joins and which name column it sorts on; None adds no join or ORDER
    ''' BY.
    ''' </summary>
    Public Enum OrderByTypes
        None = 0
        Customer = 1
        Company = 2
        Maker = 3
        Bank = 4
    End Enum
    ''' <summary>
    ''' Any other value skips the ORDER BY clause even when a sort column is chosen.
    ''' </summary>
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum
    ''' <summary>
    ''' ActiveOnly and InactiveOnly match the Active column values 1 and 0, while AllBanks at -1
    ''' adds no Active condition in Find.
    ''' </summary>
    Public Enum BankTypes
        AllBanks = -1
        InactiveOnly = 0
        ActiveOnly = 1
    End Enum

End Class
