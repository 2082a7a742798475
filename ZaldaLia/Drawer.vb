' Tracks cash drawers in a Drawer table, and records each drawer's money movements as
' DrawerEntries rows tied to the drawer's UID. CreateDrawer inserts the drawer row and then
' records the starting amount as an OpeningBalance entry. AddToDrawer and DeductFromDrawer add
' signed entries tagged with the current TransactionID. The balance methods sum those entries in
' the database instead of reading CurrentFunds. Lookups by date, drawer number or user find a UID
' and then load the drawer through GetDrawer(String), which also loads its entries. Dates in SQL
' are formatted by ConvertToDateTime for the database type in the helper's login info.
Imports PeldaLin

Public Class Drawer
    Private data As PeldaLinHelper
    Private m_UID As String = ""
    ''' <summary>
    ''' New drawers default to number 1 and to an opening time of the moment the object was
    ''' constructed.
    ''' </summary>
    Private m_DrawerNo As Integer = 1
    Private m_DateOpened As Date = Now()
    Private m_UserID As String = ""
    ''' <summary>
    ''' CreateDrawer uses this only as the opening amount. GetDrawer does not load it, so on a
    ''' loaded drawer it stays 0.
    ''' </summary>
    Private m_CurrentFunds As Double = 0
    Private m_DateClosed As Date
    Private m_LocationID As String = ""
    ''' <summary>
    ''' The eDrawerStatus values match the 0 and 1 that the SQL in this class writes to and filters
    ''' on in the CurrentStatus column.
    ''' </summary>
    Private m_DrawerStatus As Integer = eDrawerStatus.Opened
    Private m_DrawerEntries() As DrawerEntries = Nothing
    ''' <summary>
    ''' This value is copied onto every entry that AddToDrawer or DeductFromDrawer creates, so set
    ''' it before calling them.
    ''' </summary>
    Private m_TransactionID As String = ""

    Public Enum eDrawerStatus
        Closed = 0
        Opened = 1
    End Enum

    Public Enum eEntryType
        OpeningBalance = 1
        NewTransaction = 2
        VoidedTransaction = 3
        Manual = 4
        NewSale = 5
    End Enum

    Public ReadOnly Property DrawerID() As String
        Get
            Return m_UID
        End Get
    End Property
    Public Property DrawerNumber() As Integer
        Get
            Return m_DrawerNo
        End Get
        Set(ByVal Value As Integer)
            m_DrawerNo = Value
        End Set
    End Property
    Public Property DateOpened() As Date
        Get
            Return m_DateOpened
        End Get
        Set(ByVal Value As Date)
            m_DateOpened = Value
        End Set
    End Property
    Public Property UserID() As String
        Get
            Return m_UserID
        End Get
        Set(ByVal Value As String)
            m_UserID = Value
        End Set
    End Property
    Public Property CurrentFunds() As Double
        Get
            Return m_CurrentFunds
        End Get
        Set(ByVal Value As Double)
            m_CurrentFunds = Value
        End Set
    End Property
    Public Property DateClosed() As Date
        Get
            Return m_DateClosed
        End Get
        Set(ByVal Value As Date)
            m_DateClosed = Value
        End Set
    End Property
    Public Property LocationID() As String
        Get
            Return m_LocationID
        End Get
        Set(ByVal Value As String)
            m_LocationID = Value
        End Set
    End Property
    Public Property DrawerStatus() As eDrawerStatus
        Get
            Return m_DrawerStatus
        End Get
        Set(ByVal Value As eDrawerStatus)
            m_DrawerStatus = Value
        End Set
    End Property
    Public Property TransactionID() As String
        Get
            Return m_TransactionID
        End Get
        Set(ByVal Value As String)
            m_TransactionID = Value
        End Set
    End Property
    Public ReadOnly Property DrawerEntries() As DrawerEntries()
        Get
            Return m_DrawerEntries
        End Get
    End Property
    Public Function CreateDrawer() As String
        Try
            Dim strSQL As String = ""
            ' A drawer cannot be created with an opening amount of exactly 0, though other
            ' amounts, including negative ones, are accepted.
            If m_LocationID = "" Or m_UserID = "" Or m_CurrentFunds = 0 Then
                Throw New Exception("You must specify at least a LocationID, a UserID and an amount to create this drawer with")
            End If
            ' The UID is set on the instance before the duplicate check and the insert, so it is
            ' already set even if either of them throws.
            m_UID = System.Guid.NewGuid.ToString
            Dim dstemp As New DataSet
            ' A duplicate here means another drawer with the same exact opening timestamp and the
            ' same drawer number.
            dstemp = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE DateOpened = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, m_DateOpened) & "' AND DrawerNo = " & m_DrawerNo)
            If dstemp.Tables(0).Rows.Count > 0 Then
                Throw New ApplicationException("This drawer already exists." & vbCrLf & "Try using the GetDrawer() method to access this drawer")
            End If
            strSQL = "INSERT INTO Drawer (UID, DrawerNo, DateOpened, UserID, CurrentStatus,LocationID)"
            ' CurrentStatus receives m_DrawerStatus, which is Opened (1) unless it was changed
            ' before this call.
            strSQL = (strSQL & (" VALUES('" & (m_UID & ("'," & (CStr(m_DrawerNo) & (",'" & (ConvertToDateTime(data.LoginInfo.DatabaseType, m_DateOpened) & ("','" & (rq(m_UserID) & ("'," & (CStr(m_DrawerStatus) & (",'" & (rq(m_LocationID) & "')")))))))))))))
            Dim ret As Boolean = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ret Then Throw data.LastDataError.GetException
            ' The opening entry is written after the drawer row, because the entry refers to the
            ' drawer's UID. If this step fails, the drawer row stays, and GetDrawerOpeningBalance
            ' returns -1 for it.
            AddToDrawer(m_CurrentFunds, eEntryType.OpeningBalance, "")
            Return m_UID
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetUserDrawer(ByVal DateOpened As Date, ByVal UserID As String) As Drawer
        Try
            Dim dsT As New DataSet
            ' Finds an open drawer for the user opened at any time on the given calendar day. The
            ' day's time is dropped and the bounds become 12:00:00 AM and 11:59:59 PM of that day,
            ' so a drawer opened at 3 PM is found. If several match, the first row is used.
            dsT = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE CurrentStatus = 1 AND DateOpened BETWEEN '" & ConvertToDateTime(data.LoginInfo.DatabaseType, DateOpened.Date & " 12:00:00 AM") & "' AND '" & ConvertToDateTime(data.LoginInfo.DatabaseType, DateOpened.Date & " 11:59:59 PM") & "' AND UserID = '" & rq(UserID) & "'")
            If dsT.Tables(0).Rows.Count > 0 Then
                ' Loading again by UID fills in the entries as well as the drawer fields.
                Return GetDrawer(CStr(dsT.Tables(0).Rows(0).Item("UID")))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetDrawer(ByVal DateOpened As Date, ByVal DrawerNumber As Integer) As Drawer
        Try
            Dim dsT As New DataSet
            ' Unlike GetUserDrawer, this needs the exact opening timestamp stored for the drawer.
            dsT = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE DateOpened = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, DateOpened) & "' AND DrawerNo = " & DrawerNumber)
            If dsT.Tables(0).Rows.Count > 0 Then
                Return GetDrawer(CStr(dsT.Tables(0).Rows(0).Item("UID")))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetDrawer(ByVal DrawerID As String) As Drawer
        Try
            Dim dsTemp As New DataSet
            Dim dr As Drawer = Nothing
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE UID = '" & rq(DrawerID) & "'")
            If dsTemp.Tables(0).Rows.Count > 0 Then
                dr = New Drawer(data)
                dr.m_UID = dsTemp.Tables(0).Rows(0).Item("UID")
                dr.m_DrawerNo = CType(dsTemp.Tables(0).Rows(0).Item("DrawerNo"), Integer)
                dr.m_DateOpened = CType(dsTemp.Tables(0).Rows(0).Item("DateOpened"), Date)
                dr.m_UserID = dsTemp.Tables(0).Rows(0).Item("UserID")
                ' A NULL DateClosed leaves the field at the default Date value.
                If Not IsDBNull(dsTemp.Tables(0).Rows(0).Item("DateClosed")) Then dr.m_DateClosed = CType(dsTemp.Tables(0).Rows(0).Item("DateClosed"), Date)
                dr.m_LocationID = CType(dsTemp.Tables(0).Rows(0).Item("LocationID"), String)
                dr.m_DrawerStatus = CType(dsTemp.Tables(0).Rows(0).Item("CurrentStatus"), Integer)
                Dim entries As New DrawerEntries(data)
                ' Entries are loaded once, here. Later AddToDrawer or DeductFromDrawer calls do
                ' not refresh DrawerEntries, so reload the drawer to see them.
                dr.m_DrawerEntries = entries.GetDrawerEntries(dr.m_UID)
            End If
            Return dr
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub OpenDrawer()
        ' Reopens the drawer and clears its close date in the table only. The instance's
        ' DrawerStatus keeps its old value until the drawer is reloaded.
        data.ExecuteDataset(data.GetConnectionString, "UPDATE Drawer SET CurrentStatus = 1, DateClosed = NULL WHERE UID = '" & m_UID & "'")
    End Sub
    Public Sub CloseDrawer()
        ' The close time comes from this machine's clock (Now), not the database's. As with
        ' OpenDrawer, the instance fields are left unchanged.
        data.ExecuteDataset(data.GetConnectionString, "UPDATE Drawer SET CurrentStatus = 0, DateClosed = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, Now()) & "' WHERE UID = '" & m_UID & "'")
    End Sub
    Public Sub CloseAllDrawersBeforeToday()
        ' Closes every drawer opened before midnight of the database's current day, whatever its
        ' user or location. DateClosed is left as it was.
        data.ExecuteDataset(data.GetConnectionString, "UPDATE Drawer SET CurrentStatus = 0 WHERE DateOpened < '" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.GetToday & " 12:00:00 AM") & "'")
    End Sub
    ''' <summary>
    ''' Each call writes one entry with the amount as given, so the drawer must already have a UID
    ''' from CreateDrawer or GetDrawer.
    ''' </summary>
    Public Sub AddToDrawer(ByVal amount As Double, ByVal EntryType As Drawer.eEntryType, ByVal Memo As String)
        'Throws exceptions
        Try
            Dim newDrawEntry As New DrawerEntries(data)
            With newDrawEntry
                .DrawerID = Me.m_UID
                .EntryAmount = amount
                .EntryType = EntryType
                .TransactionID = Me.m_TransactionID
                .Memo = Memo
                .AddNew()
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub DeductFromDrawer(ByVal amount As Double, ByVal EntryType As Drawer.eEntryType, ByVal Memo As String)
        'Throws exceptions
        Try
            Dim newDrawEntry As New DrawerEntries(data)
            With newDrawEntry
                .DrawerID = Me.m_UID
                ' The amount is stored negated so a plain SUM gives the balance. For example,
                ' opening 100, adding 25 and deducting 40 sums to 85.
                .EntryAmount = -amount
                .EntryType = EntryType
                .TransactionID = Me.m_TransactionID
                .Memo = Memo
                .AddNew()
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Function GetDrawerOpeningBalance() As Double
        'Returns -1 if the drawer is unopened (no funds having been transferred in)
        Try
            Dim dsTemp As New DataSet
            ' EntryType 1 is OpeningBalance. SUM over no matching rows returns NULL, which is
            ' reported as -1.
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT SUM(EntryAmount) FROM DrawerEntries WHERE DrawerID = '" & m_UID & "' AND EntryType = 1")
            If dsTemp.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(dsTemp.Tables(0).Rows(0).Item(0)) Then
                Return CType(dsTemp.Tables(0).Rows(0).Item(0), Double)
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetDrawerBalance() As Double
        'Returns -1 if the drawer is unopened (no funds having been transferred in)
        Try
            Dim dsTemp As New DataSet
            ' Sums entries of every type, so this follows the 100 + 25 - 40 = 85 example above. A
            ' drawer with no entries returns -1.
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT SUM(EntryAmount) FROM DrawerEntries WHERE DrawerID = '" & m_UID & "'")
            If dsTemp.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(dsTemp.Tables(0).Rows(0).Item(0)) Then
                Return CType(dsTemp.Tables(0).Rows(0).Item(0), Double)
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetDrawersInUse() As Drawer()
        Try
            Dim drawers() As Drawer = Nothing
            Dim dsTemp As New DataSet
            Dim I As Integer = 0
            ' "In use" here means opened since midnight of the database's current day, whether
            ' open or closed. With no such drawer, the result is Nothing rather than an empty
            ' array.
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE DateOpened >= '" & ConvertToDateTime(data.LoginInfo.DatabaseType, GetToday & " 12:00:00 AM") & "'")
            For I = 0 To dsTemp.Tables(0).Rows.Count - 1
                ReDim Preserve drawers(I)
                drawers(I) = New Drawer(data)
                ' Each drawer is loaded again by UID so that its entries are included.
                drawers(I) = GetDrawer(CType(dsTemp.Tables(0).Rows(I).Item("UID"), String))
            Next
            Return drawers
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function GetDrawerID(ByVal DateOpened As Date, ByVal DrawerNumber As Integer) As String
        Try
            Dim dsTemp As New DataSet
            ' Returns the UID of the first drawer with this opening value and number, or an empty
            ' string when none is found.
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Drawer WHERE DateOpened = '" & DateOpened & "' AND DrawerNo = " & DrawerNumber)
            If dsTemp.Tables(0).Rows.Count > 0 Then
                Return CType(dsTemp.Tables(0).Rows(0).Item("UID"), String)
            Else : Return ""
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
        ' Passes the helper's database type to Main.SetDatabaseTypeVariables before any query on
        ' this instance runs.
        Main.SetDatabaseTypeVariables(data.DataBaseType)
    End Sub
    ''' <summary>
    ''' Asks the database for its current date using the dateSelector expression. On any failure, it
    ''' falls back to the local date.
    ''' </summary>
    Private Function GetToday() As Date
        Try
            Dim dsTemp As New DataSet
            dsTemp = data.ExecuteDataset(data.GetConnectionString, "SELECT " & dateSelector)
            ' The time part is dropped because callers append " 12:00:00 AM" to build the start of
            ' the day.
            Return CDate(dsTemp.Tables(0).Rows(0).Item(0)).Date
        Catch
            Return Today()
        End Try
    End Function
End Class
