Imports System.Math
Imports PeldaLin

<System.Serializable()> _
<System.Runtime.InteropServices.GuidAttribute("3D8A70DD-AF21-4102-B6DA-14975745CD16")> _
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class Transaction

    ''' <summary>
    ''' Database helper every query in this class runs through; the constructor also hands it to
    ''' each sub-object it creates.
    ''' </summary>
    Private data As PeldaLinHelper

    ''' <summary>
    ''' Both are written by AddNew and Update and also act as filters in Find; the location
    ''' additionally scopes the per-location numbering in AddNew and GetNextTransactionNumber.
    ''' </summary>
    Private strUserName, strLocationID As String
    ''' <summary>
    ''' Starts as today's date, so a new object stamps today on AddNew and, unless SearchDate or
    ''' IgnoreDateSearch is set, makes Find filter Transactions.TransDate by today.
    ''' </summary>
    Private dtTransDate As Date = Today
    ''' <summary>
    ''' Starts as Pending, which is also the only status AddNew writes; other values reach the row
    ''' through Update or Void, and in Find the value is a filter, with Cleared handled apart.
    ''' </summary>
    Private intCurrentStatus As StatusTypes = StatusTypes.Pending
    ''' <summary>
    ''' Any (0) is the starting value, so a transaction whose Printed was never set is stored with
    ''' 0; Find passes this value as a filter on Transactions.Printed.
    ''' </summary>
    Private intPrinted As PrintedStatus = PrintedStatus.Any
    ''' <summary>
    ''' These public fields sit behind the like-named properties and the constructor fills each with
    ''' a blank instance. Setting one to Nothing drops that table's conditions and join in Find, but
    ''' GetTransaction and GetTransactionNoImages call loaders on these instances without replacing
    ''' them first.
    ''' </summary>
    Public oCustomer As Customer
    Public oCompany As Company
    Public oMaker As Company
    Public oBank As Bank
    Public oCustomerBanks As CustomerBanks
    Public oCheck As Check
    ''' <summary>
    ''' Index 0 serves as the loader in GetTransaction and GetTransactionNoImages, and Find grows
    ''' the array to one entry per result row; on a loaded result it holds what GetOtherCharges
    ''' returned.
    ''' </summary>
    Public oOtherCharges() As OtherCharges

    ''' <summary>
    ''' Row key stored as TransID; set only by AddNew and the loaders, used as the key by Update,
    ''' AddNote and GetNotes, and reused as the new key by AddNew(True).
    ''' </summary>
    Private strUID As String
    ''' <summary>
    ''' Date stamped on notes by AddNote; exposed as NoteDate and, like dtTransDate, starts as
    ''' today.
    ''' </summary>
    Private dtDate As Date = Today
    ''' <summary>
    ''' Held as text, not a Date: when non-empty, Find and FindNoImages filter
    ''' Transactions.TransDate with this text in place of dtTransDate and do not consult
    ''' IgnoreDateSearch.
    ''' </summary>
    Private dtSearchDate As String
    Private strNote As String
    Private strDrawerID As String
    Private strCheck21ID As String
    Private strCheckGuardID As String
    ''' <summary>
    ''' Held as an Integer and written into the row as that number by AddNew only; Update does not
    ''' write it and the loaders do not read it back.
    ''' </summary>
    Private bDummyMode As Integer
    ''' <summary>
    ''' Groups rows: AddNew fills it with the new row's own ID when empty, so a lone transaction is
    ''' its own group, while rows added after setting GroupID to an existing group's ID share that
    ''' group.
    ''' </summary>
    Private strGroupID As String
    ''' <summary>
    ''' Written to the OtherAmount column with invariant formatting; the loaders copy OtherAmount
    ''' back here rather than summing the loaded charges.
    ''' </summary>
    Private dblTotalOtherCharge As Double
    ''' <summary>
    ''' Per-location number: AddNew reads back the value the insert computed, Update writes it as
    ''' held, and Find uses it as a filter.
    ''' </summary>
    Private intTransactionNo As Integer
    Private strConductor As String
    ''' <summary>
    ''' Read from the InvalidRecord column by the loaders and exposed read-only; no statement in
    ''' this class writes that column.
    ''' </summary>
    Private bInvalidRecord As Boolean = False

    ''' <summary>
    ''' Gives every sub-object a blank instance sharing the same helper and seeds OtherCharges with
    ''' one element, because GetTransaction and GetTransactionNoImages call loaders on these
    ''' instances and on OtherCharges(0) without creating them. Every Transaction built by a load
    ''' also runs this before its sub-objects are replaced by loaded ones.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
        Me.Bank = New Bank(data)
        Me.CustomerBanks = New CustomerBanks(data)
        Me.Company = New Company(data)
        Me.Maker = New Company(data)
        Me.Customer = New Customer(data)
        Me.Check = New Check(data)
        ReDim Me.OtherCharges(0)
        Me.OtherCharges(0) = New OtherCharges(data)
    End Sub
    ''' <summary>
    ''' Status codes as stored in CurrentStatus: 0 to 7 run in sequence, Cleared is 50 and Void is
    ''' 99, the number Void writes as a literal.
    ''' </summary>
    Public Enum StatusTypes As Integer
        Pending = 0
        Approved = 1
        Submitted = 2
        Hold = 3
        Deleted = 4
        BadCheck = 5
        LateReturn = 6
        Auth = 7
        Cleared = 50
        Void = 99
    End Enum
    ''' <summary>
    ''' Stored as its number in the Printed column; Any is the starting value of every new object.
    ''' </summary>
    Public Enum PrintedStatus As Integer
        Any = 0
        NotPrinted = 1
        Printed = 2
    End Enum
    ''' <summary>
    ''' Sort order for the Find and FindNoImages overloads; it only has an effect when an OrderBy
    ''' column is given.
    ''' </summary>
    Public Enum Direction As Integer
        Ascending = 1
        Descending = 2
    End Enum
    ''' <summary>
    ''' Returns the highest TransactionNo at this location plus one, or 1000 when the location has
    ''' none: with a highest number of 1041 it returns 1042. MAX over no matching rows still gives
    ''' one row, holding NULL, so in practice the IsDBNull branch is the one that yields 1000.
    ''' AddNew does not call this and computes its own number inside the insert.
    ''' </summary>
    Public Function GetNextTransactionNumber() As Integer
        Try
            Dim SQL As String
            Dim dsData As DataSet

            SQL = "SELECT MAX(TransactionNo) FROM Transactions WHERE LocationID = '" & _
                rq(strLocationID) & "'"
            dsData = Me.data.ExecuteDataset(data.GetConnectionString(), SQL)

            If dsData.Tables(0).Rows.Count > 0 Then
                If IsDBNull(dsData.Tables(0).Rows(0)(0)) = False Then
                    Return dsData.Tables(0).Rows(0)(0) + 1
                Else
                    Return 1000
                End If
            Else
                Return 1000
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds the row under a freshly generated GUID; the work is done by AddNew(Boolean).
    ''' </summary>
    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts this object's values as a new Transactions row and then takes on its identity:
    ''' strUID becomes the row's key and intTransactionNo the number the database assigned. With
    ''' OverrideUID True the key already in strUID is used instead of a new GUID.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim strNewUID As String
            If OverrideUID = False Then
                strNewUID = System.Guid.NewGuid.ToString
            Else
                strNewUID = strUID
            End If

            ' An unset GroupID compares equal to "" in VB, so both Nothing and empty make the row
            ' its own group.
            If strGroupID = "" Then
                strGroupID = strNewUID
            End If

            ' The column list and the SELECT list below must stay in the same order, nineteen
            ' entries each; INSERT ... SELECT is used in place of VALUES so one column can be
            ' computed from the table itself.
            Dim SQL As String = "INSERT INTO Transactions("
            SQL &= "TransID"
            SQL &= ",LocationID"
            SQL &= ",CustomerID"
            SQL &= ",BankID"
            SQL &= ",CompanyID"
            SQL &= ",MakerID"
            SQL &= ",CheckID"
            SQL &= ",UserName"
            SQL &= ",CurrentStatus"
            SQL &= ",DrawerID"
            SQL &= ",Printed"
            SQL &= ",Check21ID"
            SQL &= ",TransDate"
            SQL &= ",DummyMode"
            SQL &= ",CheckGuardID"
            SQL &= ",GroupID"
            SQL &= ",OtherAmount"
            SQL &= ",TransactionNo"
            SQL &= ",Conductor"
            SQL &= ")"
            ' The number is worked out in the same statement as the insert, so two clerks at one
            ' location cannot both take the same one.
            SQL &= " SELECT '" & rq(strNewUID) & "'"
            SQL &= ",'" & rq(strLocationID) & "'"
            SQL &= ",'" & rq(Customer?.UID) & "'"
            ' BankID receives the customer bank account's UID, not a Banks key; the loaders reach
            ' the bank through that account.
            SQL &= ",'" & rq(oCustomerBanks?.UID) & "'"
            SQL &= ",'" & rq(Company?.UID) & "'"
            ' No maker is stored as an empty MakerID, the case GetTransaction checks before
            ' loading one.
            If IsNothing(Maker) = False Then
                SQL &= ",'" & rq(Maker.UID) & "'"
            Else
                SQL &= ",''"
            End If
            SQL &= ",'" & rq(Check?.UID) & "'"
            SQL &= ",'" & rq(strUserName) & "'"
            ' CurrentStatus is always written as 0 (Pending) here, whatever intCurrentStatus
            ' holds; another status reaches the row through Update or Void afterwards.
            SQL &= ",0"
            SQL &= ",'" & rq(strDrawerID) & "'"
            ' Printed and DummyMode go in unquoted as numbers.
            SQL &= "," & intPrinted & ""
            SQL &= ",'" & rq(strCheck21ID) & "'"
            SQL &= ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, dtTransDate) & "'"
            SQL &= "," & bDummyMode & ""
            SQL &= ",'" & rq(strCheckGuardID) & "'"
            SQL &= ", '" & rq(strGroupID) & "'"
            ' Invariant culture keeps a period as the decimal mark: 12.5 is written as 12.5 even
            ' where the system culture would write 12,5, which the SQL would read as two separate
            ' values.
            SQL &= "," & dblTotalOtherCharge.ToString(CultureInfo.InvariantCulture) & ""
            ' With no earlier row at the location MAX is NULL and COALESCE gives 1000; with a
            ' highest number of 1041 the new row gets 1042. An aggregate SELECT without GROUP BY
            ' always yields exactly one row, so exactly one row is inserted.
            SQL &= ",COALESCE(MAX(TransactionNo) + 1, 1000)"
            SQL &= ",'" & rq(strConductor) & "'"
            ' This FROM and WHERE belong to the SELECT that feeds the insert; they limit the MAX
            ' to this location.
            SQL &= " FROM Transactions WHERE LocationID = '" & rq(strLocationID) & "'"

            Dim bSuccessful As Boolean
            ' Two clerks adding at once can deadlock on the number; the one the server stops runs
            ' the insert again.
            Do
                ' A failure whose message lacks "deadlock" in any letter case ends the loop at
                ' once; a deadlocked attempt reruns the same text, so the number is computed again
                ' on each run.
                bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)
            Loop Until bSuccessful OrElse Not data.LastDataError.GetException.Message.ToLower.Contains("deadlock")

            ' On a non-deadlock failure the helper's last error is raised, and strUID and the
            ' number stay as they were.
            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If

            ' strUID changes only after the insert succeeds; the number the server chose is then
            ' read back by that key, and the Long from GetTransactionNo is narrowed to Integer.
            strUID = strNewUID
            intTransactionNo = GetTransactionNo(strNewUID)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes every stored column except TransID and DummyMode back to the row whose TransID is
    ''' strUID, so the object must first have been added or loaded. The two branches differ only in
    ''' MakerID, which is written empty when Maker is Nothing. CurrentStatus and Printed go in as
    ''' their numbers, for example Hold as 3.
    ''' </summary>
    Public Sub Update()
        Try
            Dim SQL As String = ""

            If IsNothing(Maker) = False Then
                SQL = "UPDATE Transactions SET CustomerID = '" & rq(Customer?.UID) & _
                    "', LocationID = '" & rq(strLocationID) & _
                    "', BankID = '" & rq(oCustomerBanks?.UID) & _
                    "', CompanyID = '" & rq(Company?.UID) & _
                    "', MakerID = '" & rq(Maker.UID) & _
                    "', CheckID = '" & rq(Check?.UID) & _
                    "', UserName = '" & rq(strUserName) & _
                    "', CurrentStatus = " & intCurrentStatus & _
                    ", DrawerID = '" & rq(strDrawerID) & _
                    "', Printed = " & intPrinted & _
                    ", Check21iD = '" & rq(strCheck21ID) & _
                    "', TransDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, dtTransDate) & _
                    "', CheckGuardID = '" & rq(strCheckGuardID) & _
                    "', GroupID = '" & rq(strGroupID) & _
                    "', OtherAmount = " & dblTotalOtherCharge.ToString(CultureInfo.InvariantCulture) & _
                    ", TransactionNo = " & intTransactionNo & _
                    ", Conductor = '" & rq(strConductor) & _
                    "' WHERE TransID = '" & rq(strUID) & "'"
            Else
                SQL = "UPDATE Transactions SET CustomerID = '" & rq(Customer?.UID) & _
                    "', LocationID = '" & rq(strLocationID) & _
                    "', BankID = '" & rq(oCustomerBanks?.UID) & _
                    "', CompanyID = '" & rq(Company?.UID) & _
                    "', MakerID = '" & "" & _
                    "', CheckID = '" & rq(Check?.UID) & _
                    "', UserName = '" & rq(strUserName) & _
                    "', CurrentStatus = " & intCurrentStatus & _
                    ", DrawerID = '" & rq(strDrawerID) & _
                    "', Printed = " & intPrinted & _
                    ", Check21iD = '" & rq(strCheck21ID) & _
                    "', TransDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, dtTransDate) & _
                    "', CheckGuardID = '" & rq(strCheckGuardID) & _
                    "', GroupID = '" & rq(strGroupID) & _
                    "', OtherAmount = " & dblTotalOtherCharge.ToString(CultureInfo.InvariantCulture) & _
                    ", TransactionNo = " & intTransactionNo & _
                    ", Conductor = '" & rq(strConductor) & _
                    "' WHERE TransID = '" & rq(strUID) & "'"
            End If


            Dim bSuccessful As Boolean
            ' ExecuteNonQuery reports success as a Boolean; on False the helper's last error is
            ' raised below.
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Searches with no ORDER BY; the work is done by Find(String, Direction).
    ''' </summary>
    Public Function Find() As Transaction()
        Return Me.Find("", Direction.Ascending)
    End Function

    ''' <summary>
    ''' Orders ascending by the given column.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String) As Transaction()
        Return Me.Find(OrderBy, Direction.Ascending)
    End Function

    ''' <summary>
    ''' Uses this object as a query by example: each value for which BuildSQLStatement returns text
    ''' becomes a condition, a joined table is kept only when its sub-object contributed a
    ''' condition, and each matching row becomes a new, fully loaded Transaction. Dropping an unused
    ''' join means a row lacking, say, a Customers match is not lost when no customer condition was
    ''' given. Loading makes one loader call per sub-object for every row, on top of the search
    ''' query itself.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Transaction()

        Try
            Dim lstartTime As Long = Now.Ticks

            Dim SQL As String = ""
            Dim CustomerSQL As String = ""
            Dim CompanySQL As String = ""
            Dim makerSQL As String = ""
            Dim BankSQL As String = ""
            Dim CustbanksSQL As String = ""
            Dim CheckSQL As String = ""
            Dim CustomerJoin As String = ""
            Dim CompanyJoin As String = ""
            Dim makerJoin As String = ""
            Dim CustbanksJoin As String = ""
            Dim BankJoin As String = ""
            Dim CheckJoin As String = ""

            ' The constructor makes every sub-object non-Nothing, so these branches normally run
            ' and only an empty fragment removes the join.
            If oCustomer Is Nothing = False Then
                CustomerJoin = " INNER JOIN Customers ON Customers.CustomerID = Transactions.CustomerID "

                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerFirst", oCustomer.FirstName, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerMI", oCustomer.MiddleInitial, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerLast", oCustomer.LastName, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerAddress1", oCustomer.Address1, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerAddress2", oCustomer.Address2, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerCity", oCustomer.City, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerState", oCustomer.State, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerZipCode", oCustomer.ZipCode, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerPhone", oCustomer.HomePhone, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerWork", oCustomer.WorkPhone, DataType.oString)

                If CustomerSQL = "" Then
                    CustomerJoin = ""
                End If

            End If

            If oCompany Is Nothing = False Then
                CompanyJoin = " INNER JOIN Company ON Company.CompanyID = Transactions.CompanyID "
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.CompanyName", oCompany.CompanyName, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Address1", oCompany.Address1, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Address2", oCompany.Address2, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.City", oCompany.City, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.State", oCompany.State, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Zip", oCompany.ZipCode, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Phone", oCompany.Phone, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Fax", oCompany.Fax, DataType.oString)

                If CompanySQL = "" Then
                    CompanyJoin = ""
                End If
            End If

            If oMaker Is Nothing = False Then
                ' The maker is a second join to Company under the alias Maker, so its conditions
                ' name Maker.* and stay apart from the Company join's columns.
                makerJoin = " INNER JOIN Company AS Maker ON Maker.CompanyID = Transactions.MakerID"
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.CompanyName", oMaker.CompanyName, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Address1", oMaker.Address1, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Address2", oMaker.Address2, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.City", oMaker.City, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.State", oMaker.State, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Zip", oMaker.ZipCode, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Phone", oMaker.Phone, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Fax", oMaker.Fax, DataType.oString)

                If makerSQL = "" Then
                    makerJoin = ""
                End If
            End If

            If oCustomerBanks Is Nothing = False Then
                ' Transactions.BankID holds the customer bank account UID, hence the join on
                ' CustBanks.UID.
                CustbanksJoin = " INNER JOIN CustBanks ON CustBanks.UID = Transactions.BankID"
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.UID", oCustomerBanks.UID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CustomerID", oCustomerBanks.CustomerID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CompanyID", oCustomerBanks.CompanyID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.BankID", oCustomerBanks.BankID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.AcctNo", oCustomerBanks.AccountNumber, DataType.oString)

                If CustbanksSQL = "" Then
                    CustbanksJoin = ""
                End If
            End If

            If oBank Is Nothing = False Then
                ' Banks is reached through CustBanks rather than Transactions, so a bank condition
                ' cannot stand on its own join.
                BankJoin = " INNER JOIN Banks ON Banks.BankID = CustBanks.BankID"
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.BankName", oBank.BankName, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Address1", oBank.Address1, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Address2", oBank.Address2, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.City", oBank.City, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.State", oBank.State, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Zip", oBank.ZipCode, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Phone", oBank.Phone, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Fax", oBank.Fax, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.RoutingNo", oBank.RoutingNo, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.NSFCharge", oBank.NSFCharge, DataType.oNumber)

                If BankSQL = "" Then
                    BankJoin = ""
                Else
                    ' Restores the CustBanks join that empty account conditions removed; the
                    ' assembly below places CustbanksJoin before BankJoin, which this ON clause
                    ' needs.
                    CustbanksJoin = " INNER JOIN CustBanks ON CustBanks.UID = Transactions.BankID"
                End If
            End If

            If oCheck Is Nothing = False Then
                ' Check conditions go into CheckSQL, which also collects the Transactions-level
                ' conditions below; CheckJoin still depends only on the check's own fragments
                ' because it is tested before those are added.
                CheckJoin = " INNER JOIN Checks ON Checks.CheckID = Transactions.CheckID "
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.CheckNo", oCheck.CheckNo, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransDate", oCheck.TransDate, DataType.oDateTime)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransAmount", oCheck.TransAmount, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransFee", oCheck.TransFee, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TotalAmount", oCheck.TotalAmount, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.Memo", oCheck.Memo, DataType.oString)

                If CheckSQL = "" Then
                    CheckJoin = ""
                End If
            End If

            ' Date rule: a non-empty SearchDate wins; otherwise TransDate is used unless
            ' IgnoreDateSearch is True. A fresh object therefore searches today's date only; set
            ' IgnoreDateSearch to search all dates.
            If dtSearchDate = "" Then
                If Not Me.IgnoreDateSearch Then
                    CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransDate", dtTransDate, DataType.oDateTime)
                End If
            Else
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransDate", dtSearchDate, DataType.oDateTime)
            End If

            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.UserName", strUserName, DataType.oString)

            ' A Cleared search hands BuildSQLStatement the text "!99" in place of 50 (99 is Void's
            ' number); every other status, the default Pending (0) included, is passed as its
            ' number.
            If intCurrentStatus = StatusTypes.Cleared Then
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CurrentStatus", "!99", DataType.oNumber)
            Else
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CurrentStatus", intCurrentStatus, DataType.oNumber)
            End If
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.DrawerID", strDrawerID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.Printed", intPrinted, DataType.oNumber)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.Check21ID", strCheck21ID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CheckGuardID", strCheckGuardID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.LocationID", strLocationID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransactionNo", intTransactionNo, DataType.oNumber)

            ' Join order matters here: CustbanksJoin precedes BankJoin because the Banks ON clause
            ' names CustBanks.
            SQL = CustomerJoin & CompanyJoin & makerJoin & CustbanksJoin & BankJoin & CheckJoin
            ' WHERE is added only when at least one fragment exists; with none, every Transactions
            ' row is selected.
            If (CustomerSQL & CompanySQL & makerSQL & BankSQL & CheckSQL & CustbanksSQL) <> "" Then
                SQL = SQL & " WHERE " & CustomerSQL & CompanySQL & makerSQL & BankSQL & CheckSQL & CustbanksSQL
            End If

            SQL = "SELECT * FROM Transactions " & SQL

            'Hack to remove the "AND" if not needed
            If SQL.IndexOf("AND") <> -1 Then
                ' Keeps everything before the character that precedes the last "AND": "... WHERE x
                ' = 'a' AND " becomes "... WHERE x = 'a'". The search is case-sensitive and runs
                ' over the whole statement, joins included.
                SQL = SQL.Substring(0, SQL.LastIndexOf("AND") - 1)
            End If

            ' OrderBy is inserted verbatim as column text: "TransDate" with Descending appends "
            ' ORDER BY TransDate DESC"; an empty OrderBy leaves the order to the database.
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        SQL = SQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        SQL = SQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If

            ' Each DebugPrint result is fed back as the start time of the next logged step.
            lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Transaction.Find (ExecuteSearch): " & SQL, lstartTime, Now.Ticks)
            Dim dsData As DataSet
            dsData = Me.data.ExecuteDataset(data.GetConnectionString(), SQL)
            lstartTime = DebugPrint("debug.log", "End ZaldaLia.Transaction.Find (ExecuteSearch): Results --  " & dsData.Tables(0).Rows.Count & " records found.", lstartTime, Now.Ticks)
            ' Sized from the row count; zero rows gives an empty array rather than Nothing, and
            ' the loop body never runs.
            Dim Transaction(dsData.Tables(0).Rows.Count - 1) As Transaction

            For intLoop As Integer = 0 To dsData.Tables(0).Rows.Count - 1
                ' These replace this object's own sub-objects on every row, so after a search that
                ' returns rows the criteria held in Customer, Company and the rest are gone; set
                ' them again before reusing this object as a filter.
                Me.Customer = New Customer(data)
                Me.Company = New Company(data)
                Me.Maker = New Company(data)
                Me.Bank = New Bank(data)
                Me.CustomerBanks = New CustomerBanks(data)
                Me.Check = New Check(data)


                ' OtherCharges grows by one element per row, keeping earlier ones, so after the
                ' loop it holds one loader per result row.
                ReDim Preserve Me.OtherCharges(intLoop)
                Me.OtherCharges(intLoop) = New OtherCharges(Me.data)

                ' Each result gets its own Transaction with default sub-objects from the
                ' constructor, which the loaders below replace.
                Transaction(intLoop) = New Transaction(Me.data)
                Transaction(intLoop).strUID = dsData.Tables(0).Rows(intLoop)("TransID")

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Customer.GetCustomer: " & dsData.Tables(0).Rows(intLoop)("CustomerID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Customer = Me.Customer.GetCustomer(dsData.Tables(0).Rows(intLoop)("CustomerID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Customer.GetCustomer: " & dsData.Tables(0).Rows(intLoop)("CustomerID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Company.GetCompany: " & dsData.Tables(0).Rows(intLoop)("CompanyID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Company = Me.Company.GetCompany(dsData.Tables(0).Rows(intLoop)("CompanyID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Company.GetCompany: " & dsData.Tables(0).Rows(intLoop)("CompanyID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Maker.GetCompany: " & dsData.Tables(0).Rows(intLoop)("MakerID"), lstartTime, Now.Ticks)
                ' The maker is loaded from MakerID as stored, empty or not.
                Transaction(intLoop).Maker = Maker.GetCompany(dsData.Tables(0).Rows(intLoop)("MakerID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Maker.GetCompany: " & dsData.Tables(0).Rows(intLoop)("MakerID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.CustomerBanks.GetCustomerBank: " & dsData.Tables(0).Rows(intLoop)("BankID"), lstartTime, Now.Ticks)
                Transaction(intLoop).CustomerBanks = Me.CustomerBanks.GetCustomerBank(dsData.Tables(0).Rows(intLoop)("BankID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.CustomerBanks.GetCustomerBank: " & dsData.Tables(0).Rows(intLoop)("BankID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Bank.GetBank: " & Transaction(intLoop).CustomerBanks?.BankID, lstartTime, Now.Ticks)
                ' The bank is found through the account just loaded; if that account is Nothing,
                ' ?. passes Nothing as the bank ID.
                Transaction(intLoop).Bank = Me.Bank.GetBank(Transaction(intLoop).CustomerBanks?.BankID)
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Bank.GetBank: " & Transaction(intLoop).CustomerBanks?.BankID, lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Check.GetCheck: " & dsData.Tables(0).Rows(intLoop)("CheckID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Check = Me.Check.GetCheck(dsData.Tables(0).Rows(intLoop)("CheckID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Check.GetCheck: " & dsData.Tables(0).Rows(intLoop)("CheckID"), lstartTime, Now.Ticks)

                ' GetOtherCharges runs twice per row, once to test for Nothing and once to keep
                ' the result; a Nothing result leaves the new object's one-element default array
                ' in place.
                If Not IsNothing(Me.OtherCharges(intLoop).GetOtherCharges(Transaction(intLoop).strUID)) Then
                    lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.OtherCharges.GetOtherCharges: " & Transaction(intLoop).strUID, lstartTime, Now.Ticks)
                    Transaction(intLoop).OtherCharges = Me.OtherCharges(intLoop).GetOtherCharges(Transaction(intLoop).strUID)
                    lstartTime = DebugPrint("debug.log", "End ZaldaLia.OtherCharges.GetOtherCharges: " & Transaction(intLoop).strUID, lstartTime, Now.Ticks)
                End If

                ' The remaining columns are copied with implicit conversions; TotalOtherCharge
                ' takes the stored OtherAmount, not a sum of the charges just loaded.
                Transaction(intLoop).TotalOtherCharge = dsData.Tables(0).Rows(intLoop)("OtherAmount")
                Transaction(intLoop).UserName = dsData.Tables(0).Rows(intLoop)("UserName")
                Transaction(intLoop).CurrentStatus = dsData.Tables(0).Rows(intLoop)("CurrentStatus")
                Transaction(intLoop).DrawerID = dsData.Tables(0).Rows(intLoop)("DrawerID")
                Transaction(intLoop).Check21ID = dsData.Tables(0).Rows(intLoop)("Check21ID")
                Transaction(intLoop).CheckGuardID = dsData.Tables(0).Rows(intLoop)("CheckGuardID")
                ' TransDate goes through its text form, so Convert.ToDateTime parses it under the
                ' current culture.
                Transaction(intLoop).TransDate = Convert.ToDateTime(dsData.Tables(0).Rows(intLoop)("TransDate").ToString)
                Transaction(intLoop).Printed = dsData.Tables(0).Rows(intLoop)("Printed")
                Transaction(intLoop).GroupID = dsData.Tables(0).Rows(intLoop)("GroupID")
                Transaction(intLoop).LocationID = dsData.Tables(0).Rows(intLoop)("LocationID")
                Transaction(intLoop).TransactionNumber = dsData.Tables(0).Rows(intLoop)("TransactionNo")
                Transaction(intLoop).Conductor = dsData.Tables(0).Rows(intLoop)("Conductor")
                ' The private field is set directly because InvalidRecord is read-only; strUID
                ' above is set the same way for the same reason.
                Transaction(intLoop).bInvalidRecord = dsData.Tables(0).Rows(intLoop)("InvalidRecord")
            Next

            Return Transaction

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same search as Find(), with no ORDER BY.
    ''' </summary>
    Public Function FindNoImages() As Transaction()
        Return Me.FindNoImages("", Direction.Ascending)
    End Function

    Public Function FindNoImages(ByVal OrderBy As String) As Transaction()
        Return Me.FindNoImages(OrderBy, Direction.Ascending)
    End Function

    ''' <summary>
    ''' Builds and runs exactly the same search as Find(String, Direction) and fills results the
    ''' same way; only the loaders differ: Company, Maker and Check use their NoImages variants,
    ''' while Customer, CustomerBanks, Bank and OtherCharges use the same calls as Find. A change to
    ''' the filter logic in one of the two methods needs the same change in the other.
    ''' </summary>
    Public Function FindNoImages(ByVal OrderBy As String, ByVal Direction As Direction) As Transaction()

        Try
            Dim lstartTime As Long = Now.Ticks

            Dim SQL As String = ""
            Dim CustomerSQL As String = ""
            Dim CompanySQL As String = ""
            Dim makerSQL As String = ""
            Dim BankSQL As String = ""
            Dim CustbanksSQL As String = ""
            Dim CheckSQL As String = ""
            Dim CustomerJoin As String = ""
            Dim CompanyJoin As String = ""
            Dim makerJoin As String = ""
            Dim CustbanksJoin As String = ""
            Dim BankJoin As String = ""
            Dim CheckJoin As String = ""

            If oCustomer Is Nothing = False Then
                CustomerJoin = " INNER JOIN Customers ON Customers.CustomerID = Transactions.CustomerID "

                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerFirst", oCustomer.FirstName, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerMI", oCustomer.MiddleInitial, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerLast", oCustomer.LastName, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerAddress1", oCustomer.Address1, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerAddress2", oCustomer.Address2, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerCity", oCustomer.City, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerState", oCustomer.State, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerZipCode", oCustomer.ZipCode, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerPhone", oCustomer.HomePhone, DataType.oString)
                CustomerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Customers.CustomerWork", oCustomer.WorkPhone, DataType.oString)

                If CustomerSQL = "" Then
                    CustomerJoin = ""
                End If

            End If

            If oCompany Is Nothing = False Then
                CompanyJoin = " INNER JOIN Company ON Company.CompanyID = Transactions.CompanyID "
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.CompanyName", oCompany.CompanyName, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Address1", oCompany.Address1, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Address2", oCompany.Address2, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.City", oCompany.City, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.State", oCompany.State, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Zip", oCompany.ZipCode, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Phone", oCompany.Phone, DataType.oString)
                CompanySQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Company.Fax", oCompany.Fax, DataType.oString)

                If CompanySQL = "" Then
                    CompanyJoin = ""
                End If
            End If

            If oMaker Is Nothing = False Then
                makerJoin = " INNER JOIN Company AS Maker ON Maker.CompanyID = Transactions.MakerID"
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.CompanyName", oMaker.CompanyName, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Address1", oMaker.Address1, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Address2", oMaker.Address2, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.City", oMaker.City, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.State", oMaker.State, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Zip", oMaker.ZipCode, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Phone", oMaker.Phone, DataType.oString)
                makerSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Maker.Fax", oMaker.Fax, DataType.oString)

                If makerSQL = "" Then
                    makerJoin = ""
                End If
            End If

            If oCustomerBanks Is Nothing = False Then
                CustbanksJoin = " INNER JOIN CustBanks ON CustBanks.UID = Transactions.BankID"
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.UID", oCustomerBanks.UID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CustomerID", oCustomerBanks.CustomerID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.CompanyID", oCustomerBanks.CompanyID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.BankID", oCustomerBanks.BankID, DataType.oString)
                CustbanksSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CustBanks.AcctNo", oCustomerBanks.AccountNumber, DataType.oString)

                If CustbanksSQL = "" Then
                    CustbanksJoin = ""
                End If
            End If

            If oBank Is Nothing = False Then
                BankJoin = " INNER JOIN Banks ON Banks.BankID = CustBanks.BankID"
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.BankName", oBank.BankName, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Address1", oBank.Address1, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Address2", oBank.Address2, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.City", oBank.City, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.State", oBank.State, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Zip", oBank.ZipCode, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Phone", oBank.Phone, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.Fax", oBank.Fax, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.RoutingNo", oBank.RoutingNo, DataType.oString)
                BankSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Banks.NSFCharge", oBank.NSFCharge, DataType.oNumber)

                If BankSQL = "" Then
                    BankJoin = ""
                Else
                    CustbanksJoin = " INNER JOIN CustBanks ON CustBanks.UID = Transactions.BankID"
                End If
            End If

            If oCheck Is Nothing = False Then
                CheckJoin = " INNER JOIN Checks ON Checks.CheckID = Transactions.CheckID "
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.CheckNo", oCheck.CheckNo, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransDate", oCheck.TransDate, DataType.oDateTime)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransAmount", oCheck.TransAmount, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransFee", oCheck.TransFee, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TotalAmount", oCheck.TotalAmount, DataType.oNumber)
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.Memo", oCheck.Memo, DataType.oString)

                If CheckSQL = "" Then
                    CheckJoin = ""
                End If
            End If

            If dtSearchDate = "" Then
                If Not Me.IgnoreDateSearch Then
                    CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransDate", dtTransDate, DataType.oDateTime)
                End If
            Else
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransDate", dtSearchDate, DataType.oDateTime)
            End If

            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.UserName", strUserName, DataType.oString)

            If intCurrentStatus = StatusTypes.Cleared Then
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CurrentStatus", "!99", DataType.oNumber)
            Else
                CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CurrentStatus", intCurrentStatus, DataType.oNumber)
            End If
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.DrawerID", strDrawerID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.Printed", intPrinted, DataType.oNumber)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.Check21ID", strCheck21ID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.CheckGuardID", strCheckGuardID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.LocationID", strLocationID, DataType.oString)
            CheckSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Transactions.TransactionNo", intTransactionNo, DataType.oNumber)

            SQL = CustomerJoin & CompanyJoin & makerJoin & CustbanksJoin & BankJoin & CheckJoin
            If (CustomerSQL & CompanySQL & makerSQL & BankSQL & CheckSQL & CustbanksSQL) <> "" Then
                SQL = SQL & " WHERE " & CustomerSQL & CompanySQL & makerSQL & BankSQL & CheckSQL & CustbanksSQL
            End If

            SQL = "SELECT * FROM Transactions " & SQL

            'Hack to remove the "AND" if not needed
            If SQL.IndexOf("AND") <> -1 Then
                SQL = SQL.Substring(0, SQL.LastIndexOf("AND") - 1)
            End If

            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        SQL = SQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        SQL = SQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If

            lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Transaction.Find (ExecuteSearch): " & SQL, lstartTime, Now.Ticks)
            Dim dsData As DataSet
            dsData = Me.data.ExecuteDataset(data.GetConnectionString(), SQL)
            lstartTime = DebugPrint("debug.log", "End ZaldaLia.Transaction.Find (ExecuteSearch): Results --  " & dsData.Tables(0).Rows.Count & " records found.", lstartTime, Now.Ticks)
            Dim Transaction(dsData.Tables(0).Rows.Count - 1) As Transaction

            ' As in Find, each pass replaces this object's own sub-objects and grows OtherCharges
            ' by one element.
            For intLoop As Integer = 0 To dsData.Tables(0).Rows.Count - 1
                Me.Customer = New Customer(data)
                Me.Company = New Company(data)
                Me.Maker = New Company(data)
                Me.Bank = New Bank(data)
                Me.CustomerBanks = New CustomerBanks(data)
                Me.Check = New Check(data)


                ReDim Preserve Me.OtherCharges(intLoop)
                Me.OtherCharges(intLoop) = New OtherCharges(Me.data)

                Transaction(intLoop) = New Transaction(Me.data)
                Transaction(intLoop).strUID = dsData.Tables(0).Rows(intLoop)("TransID")

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Customer.GetCustomer: " & dsData.Tables(0).Rows(intLoop)("CustomerID"), lstartTime, Now.Ticks)
                ' The customer is still loaded with the full GetCustomer here, whereas
                ' GetTransactionNoImages uses GetCustomerNoImages.
                Transaction(intLoop).Customer = Me.Customer.GetCustomer(dsData.Tables(0).Rows(intLoop)("CustomerID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Customer.GetCustomer: " & dsData.Tables(0).Rows(intLoop)("CustomerID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Company.GetCompanyNoImages: " & dsData.Tables(0).Rows(intLoop)("CompanyID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Company = Me.Company.GetCompanyNoImages(dsData.Tables(0).Rows(intLoop)("CompanyID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Company.GetCompanyNoImages: " & dsData.Tables(0).Rows(intLoop)("CompanyID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Maker.GetCompanyNoImages: " & dsData.Tables(0).Rows(intLoop)("MakerID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Maker = Maker.GetCompanyNoImages(dsData.Tables(0).Rows(intLoop)("MakerID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Maker.GetCompanyNoImages: " & dsData.Tables(0).Rows(intLoop)("MakerID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.CustomerBanks.GetCustomerBank: " & dsData.Tables(0).Rows(intLoop)("BankID"), lstartTime, Now.Ticks)
                Transaction(intLoop).CustomerBanks = Me.CustomerBanks.GetCustomerBank(dsData.Tables(0).Rows(intLoop)("BankID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.CustomerBanks.GetCustomerBank: " & dsData.Tables(0).Rows(intLoop)("BankID"), lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Bank.GetBank: " & Transaction(intLoop).CustomerBanks?.BankID, lstartTime, Now.Ticks)
                Transaction(intLoop).Bank = Me.Bank.GetBank(Transaction(intLoop).CustomerBanks?.BankID)
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Bank.GetBank: " & Transaction(intLoop).CustomerBanks?.BankID, lstartTime, Now.Ticks)

                lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.Check.GetCheckNoImages: " & dsData.Tables(0).Rows(intLoop)("CheckID"), lstartTime, Now.Ticks)
                Transaction(intLoop).Check = Me.Check.GetCheckNoImages(dsData.Tables(0).Rows(intLoop)("CheckID"))
                lstartTime = DebugPrint("debug.log", "End ZaldaLia.Check.GetCheckNoImages: " & dsData.Tables(0).Rows(intLoop)("CheckID"), lstartTime, Now.Ticks)

                If Not IsNothing(Me.OtherCharges(intLoop).GetOtherCharges(Transaction(intLoop).strUID)) Then
                    lstartTime = DebugPrint("debug.log", "Begin ZaldaLia.OtherCharges.GetOtherCharges: " & Transaction(intLoop).strUID, lstartTime, Now.Ticks)
                    Transaction(intLoop).OtherCharges = Me.OtherCharges(intLoop).GetOtherCharges(Transaction(intLoop).strUID)
                    lstartTime = DebugPrint("debug.log", "End ZaldaLia.OtherCharges.GetOtherCharges: " & Transaction(intLoop).strUID, lstartTime, Now.Ticks)
                End If

                Transaction(intLoop).TotalOtherCharge = dsData.Tables(0).Rows(intLoop)("OtherAmount")
                Transaction(intLoop).UserName = dsData.Tables(0).Rows(intLoop)("UserName")
                Transaction(intLoop).CurrentStatus = dsData.Tables(0).Rows(intLoop)("CurrentStatus")
                Transaction(intLoop).DrawerID = dsData.Tables(0).Rows(intLoop)("DrawerID")
                Transaction(intLoop).Check21ID = dsData.Tables(0).Rows(intLoop)("Check21ID")
                Transaction(intLoop).CheckGuardID = dsData.Tables(0).Rows(intLoop)("CheckGuardID")
                Transaction(intLoop).TransDate = Convert.ToDateTime(dsData.Tables(0).Rows(intLoop)("TransDate").ToString)
                Transaction(intLoop).Printed = dsData.Tables(0).Rows(intLoop)("Printed")
                Transaction(intLoop).GroupID = dsData.Tables(0).Rows(intLoop)("GroupID")
                Transaction(intLoop).LocationID = dsData.Tables(0).Rows(intLoop)("LocationID")
                Transaction(intLoop).TransactionNumber = dsData.Tables(0).Rows(intLoop)("TransactionNo")
                Transaction(intLoop).Conductor = dsData.Tables(0).Rows(intLoop)("Conductor")
                Transaction(intLoop).bInvalidRecord = dsData.Tables(0).Rows(intLoop)("InvalidRecord")
            Next

            Return Transaction

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Loads one transaction by TransID, or returns Nothing when no row matches. The parameter
    ''' hides the field of the same name, so every use of strUID inside refers to the argument.
    ''' Sub-objects are fetched through this object's own loader instances, which must be
    ''' non-Nothing, and OtherCharges(0) must exist.
    ''' </summary>
    Public Function GetTransaction(ByVal strUID As String) As Transaction
        Try
            Dim SQL As String
            SQL = "SELECT TOP 1 * FROM Transactions WHERE TransID = '" & rq(strUID) & "'"

            Dim dsData As DataSet
            dsData = Me.data.ExecuteDataset(data.GetConnectionString(), SQL)

            If dsData.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            ' Starts as a blank account, so an account lookup that throws, which the inner Try
            ' ignores, leaves a blank account; a lookup that returns Nothing still yields Nothing.
            Dim custBank As New CustomerBanks(Me.data)

            Try
                custBank = Me.CustomerBanks.GetCustomerBank(dsData.Tables(0).Rows(0)("BankID"))
            Catch
            End Try

            Dim Transaction As New Transaction(data)
            Transaction.strUID = dsData.Tables(0).Rows(0)("TransID")

            Transaction.Customer = Me.Customer.GetCustomer(dsData.Tables(0).Rows(0)("CustomerID"))
            Transaction.Company = Me.Company.GetCompany(dsData.Tables(0).Rows(0)("CompanyID"))

            ' An empty MakerID, as AddNew and Update write when there is no maker, leaves the
            ' result's default blank Maker in place.
            If dsData.Tables(0).Rows(0)("MakerID") <> "" Then
                Transaction.Maker = Maker.GetCompany(dsData.Tables(0).Rows(0)("MakerID"))
            End If

            ' The bank comes from the account's BankID; with no account the result keeps its blank
            ' default Bank.
            If IsNothing(custBank) = False Then
                Transaction.Bank = Me.Bank.GetBank(custBank.BankID)
            End If
            Transaction.CustomerBanks = custBank
            Transaction.Check = Me.Check.GetCheck(dsData.Tables(0).Rows(0)("CheckID"))

            ' Count is read on the result, so a Nothing return would make this line throw; with
            ' zero charges the default one-element array stays.
            If Me.OtherCharges(0).GetOtherCharges(strUID).Count > 0 Then
                Transaction.OtherCharges = Me.OtherCharges(0).GetOtherCharges(strUID)
            End If
            Transaction.TotalOtherCharge = dsData.Tables(0).Rows(0)("OtherAmount")
            Transaction.UserName = dsData.Tables(0).Rows(0)("UserName")
            Transaction.CurrentStatus = dsData.Tables(0).Rows(0)("CurrentStatus")
            Transaction.DrawerID = dsData.Tables(0).Rows(0)("DrawerID")
            Transaction.Check21ID = dsData.Tables(0).Rows(0)("Check21ID")
            Transaction.CheckGuardID = dsData.Tables(0).Rows(0)("CheckGuardID")
            ' Here the column value is converted directly, not through its text as in Find.
            Transaction.TransDate = Convert.ToDateTime(dsData.Tables(0).Rows(0)("TransDate"))
            Transaction.Printed = dsData.Tables(0).Rows(0)("Printed")
            Transaction.GroupID = dsData.Tables(0).Rows(0)("GroupID")
            Transaction.LocationID = dsData.Tables(0).Rows(0)("LocationID")
            Transaction.TransactionNumber = dsData.Tables(0).Rows(0)("TransactionNo")
            Transaction.Conductor = dsData.Tables(0).Rows(0)("Conductor")
            Transaction.bInvalidRecord = dsData.Tables(0).Rows(0)("InvalidRecord")

            Return Transaction
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored number for a TransID, or 0 when no row has that key; AddNew uses it to
    ''' read back the number its insert assigned.
    ''' </summary>
    Public Function GetTransactionNo(ByVal TransID As String) As Long
        Try
            Dim SQL As String
            SQL = "SELECT TOP 1 TransactionNo FROM Transactions WHERE TransID = '" & rq(TransID) & "'"

            Dim dsData As DataSet
            dsData = data.ExecuteDataset(data.GetConnectionString(), SQL)

            If dsData.Tables(0).Rows.Count = 0 Then
                Return 0
            End If

            Return dsData.Tables(0).Rows(0)("TransactionNo")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one transaction like GetTransaction but with the NoImages loaders for Customer and
    ''' Check; Company and Maker still use the full GetCompany, and the maker is looked up even when
    ''' MakerID is empty. The parameter again hides the field strUID.
    ''' </summary>
    Public Function GetTransactionNoImages(ByVal strUID As String) As Transaction

        Try
            Dim SQL As String
            SQL = "SELECT TOP 1 * FROM Transactions WHERE TransID = '" & rq(strUID) & "'"

            Dim dsData As DataSet
            dsData = data.ExecuteDataset(data.GetConnectionString(), SQL)

            If dsData.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            Dim custBank As New CustomerBanks(Me.data)

            Try
                custBank = Me.CustomerBanks.GetCustomerBank(dsData.Tables(0).Rows(0)("BankID"))
            Catch
            End Try

            Dim Transaction As New Transaction(Me.data)
            Transaction.strUID = dsData.Tables(0).Rows(0)("TransID")

            Transaction.Customer = Me.Customer.GetCustomerNoImages(dsData.Tables(0).Rows(0)("CustomerID"))
            Transaction.Company = Me.Company.GetCompany(dsData.Tables(0).Rows(0)("CompanyID"))
            Transaction.Maker = Maker.GetCompany(dsData.Tables(0).Rows(0)("MakerID"))
            ' ?. passes Nothing as the bank ID when the account lookup returned Nothing; a lookup
            ' that threw leaves the blank account from above instead.
            Transaction.Bank = Me.Bank.GetBank(custBank?.BankID)
            Transaction.CustomerBanks = custBank
            Transaction.Check = Me.Check.GetCheckNoImages(dsData.Tables(0).Rows(0)("CheckID"))

            ' Tested for Nothing here rather than by Count, so an empty but non-Nothing list
            ' replaces the default array.
            If Not IsNothing(Me.OtherCharges(0).GetOtherCharges(strUID)) Then
                Transaction.OtherCharges = Me.OtherCharges(0).GetOtherCharges(strUID)
            End If

            Transaction.TotalOtherCharge = dsData.Tables(0).Rows(0)("OtherAmount")
            Transaction.UserName = dsData.Tables(0).Rows(0)("UserName")
            Transaction.CurrentStatus = dsData.Tables(0).Rows(0)("CurrentStatus")
            Transaction.DrawerID = dsData.Tables(0).Rows(0)("DrawerID")
            Transaction.Check21ID = dsData.Tables(0).Rows(0)("Check21ID")
            Transaction.CheckGuardID = dsData.Tables(0).Rows(0)("CheckGuardID")
            Transaction.TransDate = Convert.ToDateTime(dsData.Tables(0).Rows(0)("TransDate"))
            Transaction.Printed = dsData.Tables(0).Rows(0)("Printed")
            Transaction.GroupID = dsData.Tables(0).Rows(0)("GroupID")
            Transaction.LocationID = dsData.Tables(0).Rows(0)("LocationID")
            Transaction.TransactionNumber = dsData.Tables(0).Rows(0)("TransactionNo")
            Transaction.Conductor = dsData.Tables(0).Rows(0)("Conductor")
            Transaction.bInvalidRecord = dsData.Tables(0).Rows(0)("InvalidRecord")

            Return Transaction
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Removes the given transaction's row, then its check, then its other charges, as three
    ''' separate statements keyed by the passed object, not by this one. Each step throws on failure
    ''' and the steps before it stay done: a failure deleting the check leaves the transaction row
    ''' already gone.
    ''' </summary>
    Public Sub Delete(ByVal Transaction As Transaction)
        Try
            Dim SQL As String
            SQL = "DELETE FROM Transactions WHERE TransID = '" & rq(Transaction.strUID) & "'"

            Dim bSuccessful As Boolean
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If

            ' The check is keyed by the passed object's Check UID; if Check is Nothing, ?. yields
            ' Nothing for the key.
            SQL = "DELETE FROM Checks WHERE CheckID = '" & rq(Transaction.Check?.UID) & "'"

            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If


            SQL = "DELETE FROM OtherCharges WHERE TransactionID = '" & rq(Transaction.strUID) & "'"

            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Marks the given transaction Void by writing 99, the value of StatusTypes.Void, directly;
    ''' unlike Delete, the row and its check stay. Only the database changes, so the passed object's
    ''' CurrentStatus keeps its old value.
    ''' </summary>
    Public Sub Void(ByVal Transaction As Transaction)
        Try
            Dim SQL As String
            SQL = "UPDATE Transactions SET " & _
                  "CurrentStatus = 99" & _
                  " WHERE TransID = '" & rq(Transaction.strUID) & "'"

            Dim bSuccessful As Boolean
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one note for this transaction, keyed by strUID and dated with NoteDate, so AddNew or
    ''' a load must have set the ID first. The text goes between quotes as set through Note, whose
    ''' setter turns each ' into `, so "can't pay" is stored as "can`t pay".
    ''' </summary>
    Public Sub AddNote()
        Try

            Dim SQL As String = "INSERT INTO TransactionNotes " & _
                                "(TransID,NoteDate,NoteText)" & _
                                " VALUES('" & rq(strUID) & "','" & _
                                ConvertToDateTime(data.LoginInfo.DatabaseType, dtDate) & "','" & _
                                strNote & "')"

            Dim bSuccessful As Boolean
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString(), SQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the note texts for this transaction in NoteDate order, or an empty array rather than
    ''' Nothing when there are none; only NoteText is returned, not the dates.
    ''' </summary>
    Public Function GetNotes() As String()

        Try
            Dim dsData As New DataSet
            Dim SQL As String
            Dim strNotes() As String

            SQL = "SELECT * FROM TransactionNotes WHERE TransID = '" & rq(strUID) & "' ORDER BY NoteDate"

            strNotes = New String() {}

            dsData = Me.data.ExecuteDataset(data.GetConnectionString(), SQL)

            If dsData.Tables(0).Rows.Count > 0 Then
                For intLoop As Integer = 0 To dsData.Tables(0).Rows.Count - 1
                    ' ReDim Preserve grows the array by one element per row, ending at the row
                    ' count.
                    ReDim Preserve strNotes(intLoop)
                    strNotes(intLoop) = dsData.Tables(0).Rows(intLoop)("NoteText")
                Next
            End If

            Return strNotes
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    '##################################
    '### Transaction Properties
    '##################################
    Public Property DataConnection() As PeldaLinHelper
        Get
            ' The setter replaces only this object's helper; the sub-objects built by the
            ' constructor are not given the new one.
            Return Me.data
        End Get
        Set(ByVal value As PeldaLinHelper)
            Me.data = value
        End Set
    End Property

    ''' <summary>
    ''' Empty until AddNew succeeds or a loader sets it; it is the key Update, AddNote and GetNotes
    ''' use.
    ''' </summary>
    Public ReadOnly Property TransactionID() As String
        Get
            Return Me.strUID
        End Get
    End Property

    ''' <summary>
    ''' Scopes the per-location TransactionNo, so it must be set before AddNew or
    ''' GetNextTransactionNumber.
    ''' </summary>
    Public Property LocationID() As String
        Get
            Return strLocationID
        End Get
        Set(ByVal value As String)
            strLocationID = value
        End Set
    End Property

    ''' <summary>
    ''' Written to the row by AddNew and Update; in a search it is the default date filter.
    ''' </summary>
    Public Property TransDate() As Date
        Get
            Return Me.dtTransDate
        End Get
        Set(ByVal value As Date)
            Me.dtTransDate = value
        End Set
    End Property

    ''' <summary>
    ''' Text date filter that outranks TransDate and IgnoreDateSearch in Find; leave it empty or
    ''' Nothing to fall back to TransDate.
    ''' </summary>
    Public Property SearchDate() As String
        Get
            Return Me.dtSearchDate
        End Get
        Set(ByVal value As String)
            Me.dtSearchDate = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as OtherAmount; it is not recalculated from OtherCharges when either one changes.
    ''' </summary>
    Public Property TotalOtherCharge() As Double
        Get
            Return Me.dblTotalOtherCharge
        End Get
        Set(ByVal value As Double)
            Me.dblTotalOtherCharge = value
        End Set
    End Property


    Public Property UserName() As String
        Get
            Return Me.strUserName
        End Get
        Set(ByVal value As String)
            Me.strUserName = value
        End Set
    End Property

    Public Property Customer() As Customer
        Get
            Return Me.oCustomer
        End Get
        Set(ByVal value As Customer)
            Me.oCustomer = value
        End Set
    End Property

    Public Property Company() As Company
        Get
            Return Me.oCompany
        End Get
        Set(ByVal value As Company)
            Me.oCompany = value
        End Set
    End Property
    ''' <summary>
    ''' With Maker set to Nothing, AddNew and Update store an empty MakerID.
    ''' </summary>
    Public Property Maker() As Company
        Get
            Return Me.oMaker
        End Get
        Set(ByVal value As Company)
            Me.oMaker = value
        End Set
    End Property

    Public Property Bank() As Bank
        Get
            Return Me.oBank
        End Get
        Set(ByVal value As Bank)
            Me.oBank = value
        End Set
    End Property

    ''' <summary>
    ''' Its UID is what AddNew and Update store in Transactions.BankID, and the bank is loaded
    ''' through it.
    ''' </summary>
    Public Property CustomerBanks() As CustomerBanks
        Get
            Return Me.oCustomerBanks
        End Get
        Set(ByVal value As CustomerBanks)
            Me.oCustomerBanks = value
        End Set
    End Property

    Public Property Check() As Check
        Get
            Return Me.oCheck
        End Get
        Set(ByVal value As Check)
            Me.oCheck = value
        End Set
    End Property

    ''' <summary>
    ''' After a load this holds what GetOtherCharges returned, or the one-element default when that
    ''' was Nothing (or, in GetTransaction, empty).
    ''' </summary>
    Public Property OtherCharges() As OtherCharges()
        Get
            Return Me.oOtherCharges
        End Get
        Set(ByVal value As OtherCharges())
            Me.oOtherCharges = value
        End Set
    End Property


    ''' <summary>
    ''' AddNew ignores this and writes Pending; Update writes it, and Find filters on it.
    ''' </summary>
    Public Property CurrentStatus() As StatusTypes
        Get
            Return Me.intCurrentStatus
        End Get
        Set(ByVal value As StatusTypes)
            Me.intCurrentStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Date AddNote stamps on the note; starts as today, so set it before AddNote to record another
    ''' date.
    ''' </summary>
    Public Property NoteDate() As Date
        Get
            Return Me.dtDate
        End Get
        Set(ByVal value As Date)
            Me.dtDate = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps each single quote for a backtick before AddNote places the text in SQL;
    ''' setting Nothing throws, since Replace is called on the value.
    ''' </summary>
    Public Property Note() As String
        Get
            Return Me.strNote
        End Get
        Set(ByVal value As String)
            Me.strNote = value.Replace("'", "`")
        End Set
    End Property

    Public Property DrawerID() As String
        Get
            Return Me.strDrawerID
        End Get
        Set(ByVal value As String)
            Me.strDrawerID = value
        End Set
    End Property

    Public Property Printed() As PrintedStatus
        Get
            Return Me.intPrinted
        End Get
        Set(ByVal value As PrintedStatus)
            Me.intPrinted = value
        End Set
    End Property

    Public Property Check21ID() As String
        Get
            Return Me.strCheck21ID
        End Get
        Set(ByVal value As String)
            Me.strCheck21ID = value
        End Set
    End Property

    Public Property CheckGuardID() As String
        Get
            Return Me.strCheckGuardID
        End Get
        Set(ByVal value As String)
            Me.strCheckGuardID = value
        End Set
    End Property

    ''' <summary>
    ''' Written only by AddNew.
    ''' </summary>
    Public Property DummyMode() As Integer
        Get
            Return Me.bDummyMode
        End Get
        Set(ByVal value As Integer)
            Me.bDummyMode = value
        End Set
    End Property

    ''' <summary>
    ''' Set before AddNew to attach the new row to an existing group; left empty, it becomes the new
    ''' row's own ID.
    ''' </summary>
    Public Property GroupID() As String
        Get
            Return Me.strGroupID
        End Get
        Set(ByVal value As String)
            Me.strGroupID = value
        End Set
    End Property

    ''' <summary>
    ''' Normally assigned by AddNew; a value set here is written back by Update and used as a filter
    ''' by Find.
    ''' </summary>
    Public Property TransactionNumber() As Integer
        Get
            Return intTransactionNo
        End Get
        Set(ByVal value As Integer)
            intTransactionNo = value
        End Set
    End Property

    Public Property Conductor() As String
        Get
            Return strConductor
        End Get
        Set(ByVal value As String)
            strConductor = value
        End Set
    End Property

    ''' <summary>
    ''' Only the loaders set it; nothing in this class writes it to the database.
    ''' </summary>
    Public ReadOnly Property InvalidRecord() As Boolean
        Get
            Return bInvalidRecord
        End Get
    End Property

    ''' <summary>
    ''' When True and SearchDate is empty, Find and FindNoImages add no date condition; a non-empty
    ''' SearchDate still applies.
    ''' </summary>
    Public Property IgnoreDateSearch As Boolean = False

    Public Property CustomerID As String = ""
    Public Property CompanyID As String = ""
    Public Property MakerID As String = ""
    Public Property BankID As String = ""
    Public Property CheckID As String = ""

End Class
