' Stores fee bands grouped into named fee tables, reading and writing them through the
' PeldaLinHelper held in data by building SQL text with concatenation. A Fee instance is both a
' value holder and the service that saves it: callers set TableName, the amounts and the flags,
' then call AddNew, Update, Find or GetFeeAmount, which read those fields. Callers name fee tables
' by name, while the Fees rows refer to them by UID, and the private GetFeeTable helpers translate
' between the two, each with its own query. Failed writes raise the helper's LastDataError
' exception, and rows read back become new Fee objects that share the same data helper.
Imports PeldaLin

<Serializable()> Public Class Fee
#Region "Private Class Vars"
    ''' <summary>
    ''' Data access helper given to the constructor; every query in the class runs through it, and
    ''' it is passed on to each Fee built from a row.
    ''' </summary>
    Private data As PeldaLinHelper
    ''' <summary>
    ''' Input to GetFeeAmount only; no statement here writes it to the Fees table.
    ''' </summary>
    Private dblAmount As Double
    Private strFeeTable As String
    Private dblStartAmount As Double
    Private dblEndAmount As Double
    ''' <summary>
    ''' Kept as text and stored in the FeeAmount column as quoted text, with single quotes doubled.
    ''' </summary>
    Private strFeeAmount As String
    Private dblAdditionalCharge As Double
    ''' <summary>
    ''' Set only by AddNew after a successful insert, or when Find and GetFee build a Fee from a
    ''' row.
    ''' </summary>
    Private strUID As String
    ''' <summary>
    ''' The flags are held as 0 or 1 integers so they can be joined straight into SQL;
    ''' Convert.ToInt32(True) gives 1 and Convert.ToBoolean(1) gives True.
    ''' </summary>
    Private bRestricted As Integer
    ''' <summary>
    ''' intRound is written to the AutoRound column and intRoundType to the RoundType column.
    ''' </summary>
    Private intRound As Integer
    Private intRoundType As Integer
    Private bIsDefault As Integer
    Private bIsTableDeleted As Integer
#End Region

#Region "Public Enums"
    ''' <summary>
    ''' Sort direction for Find; a value other than these two adds no ORDER BY.
    ''' </summary>
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum
    ''' <summary>
    ''' Saved as its integer value in the RoundType column of Fees.
    ''' </summary>
    Public Enum RoundTypes
        None = 0
        Fee = 1
        Payout = 2
    End Enum
    ''' <summary>
    ''' Saved as its integer value in the AutoRound column of Fees.
    ''' </summary>
    Public Enum eRound
        None = 0
        Up = 1
        Down = 2
    End Enum
    ''' <summary>
    ''' One FeeTable row as returned by EnumerateFeeTables.
    ''' </summary>
    Public Structure FeeTable
        Dim UID As String
        Dim Name As String
        Dim Restricted As Boolean
        Dim IsDefault As Boolean
        Dim IsDeleted As Boolean
    End Structure
#End Region

#Region "Public Class Properties"
    Public ReadOnly Property UID() As String
        Get
            UID = strUID
        End Get
    End Property
    Public Property StartAmount() As Double
        Get
            StartAmount = dblStartAmount
        End Get
        Set(ByVal value As Double)
            dblStartAmount = value
        End Set
    End Property
    Public Property EndAmount() As Double
        Get
            EndAmount = dblEndAmount
        End Get
        Set(ByVal value As Double)
            dblEndAmount = value
        End Set
    End Property
    Public Property FeeAmount() As String
        Get
            FeeAmount = strFeeAmount
        End Get
        Set(ByVal value As String)
            strFeeAmount = value
        End Set
    End Property
    Public Property AdditionalCharge() As Double
        Get
            AdditionalCharge = dblAdditionalCharge
        End Get
        Set(ByVal value As Double)
            dblAdditionalCharge = value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Amount = dblAmount
        End Get
        Set(ByVal value As Double)
            dblAmount = value
        End Set
    End Property
    Public Property TableName() As String
        Get
            TableName = strFeeTable
        End Get
        Set(ByVal value As String)
            strFeeTable = value
        End Set
    End Property
    ''' <summary>
    ''' Restricted and IsDefault describe the fee's table, not the fee itself: AddNewTable and
    ''' Update write them to FeeTable, and Find and GetFee read them back from FeeTable.
    ''' </summary>
    Public Property Restricted() As Boolean
        Get
            Restricted = Convert.ToBoolean(bRestricted)
        End Get
        Set(ByVal value As Boolean)
            bRestricted = Convert.ToInt32(value)
        End Set
    End Property
    Public Property IsDefault() As Boolean
        Get
            IsDefault = Convert.ToBoolean(bIsDefault)
        End Get
        Set(ByVal value As Boolean)
            bIsDefault = Convert.ToInt32(value)
        End Set
    End Property
    ''' <summary>
    ''' Filled from FeeTable.Active when a fee is read; True only when the table row exists with
    ''' Active equal to 0.
    ''' </summary>
    Public Property IsTableDeleted() As Boolean
        Get
            IsTableDeleted = Convert.ToBoolean(bIsTableDeleted)
        End Get
        Set(ByVal value As Boolean)
            bIsTableDeleted = Convert.ToInt32(value)
        End Set
    End Property
    Public Property RoundType() As RoundTypes
        Get
            RoundType = CType(intRoundType, Fee.RoundTypes)
        End Get
        Set(ByVal value As RoundTypes)
            intRoundType = value
        End Set
    End Property
    Public Property Round() As eRound
        Get
            Round = CType(intRound, Fee.eRound)
        End Get
        Set(ByVal value As eRound)
            intRound = value
        End Set
    End Property
#End Region

#Region "Public Class Functions"
    ''' <summary>
    ''' Inserts a FeeTable row with a fresh GUID as its UID and this instance's Restricted and
    ''' IsDefault flags, then returns the new UID. The name has its single quotes doubled; Active is
    ''' not set by this statement.
    ''' </summary>
    Private Function AddNewTable(ByVal strTableName As String) As String
        Dim blnSuccess As Boolean
        Dim strTableID As String
        Dim strSQL As String

        Try
            strTableID = System.Guid.NewGuid.ToString
            strSQL = "INSERT INTO FeeTable (UID, TableName, Restricted, IsDefault) VALUES('" & strTableID & "','" & Replace(strTableName, "'", "''") & "'," & bRestricted & "," & bIsDefault & ")"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            Else
                Return strTableID
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists fee tables with Active = 1, growing the array by one element for each row.
    ''' </summary>
    Public Function EnumerateFeeTables() As FeeTable()
        Dim ds As DataSet
        Dim FTables() As FeeTable
        Dim c As Integer
        Dim strSQL As String

        Try
            ds = New DataSet
            strSQL = "SELECT * FROM FeeTable WHERE Active = 1"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' ReDim to -1 gives an empty array, so a query with no rows returns a zero-length
            ' array rather than Nothing.
            ReDim FTables(-1)
            For c = 0 To ds.Tables(0).Rows.Count - 1
                ReDim Preserve FTables(c)
                FTables(c).UID = ds.Tables(0).Rows(c)("UID").ToString
                FTables(c).Name = ds.Tables(0).Rows(c)("TableName").ToString
                ' Flags are read as text and converted to an integer, so a stored 1 becomes True
                ' and 0 becomes False.
                FTables(c).Restricted = CBool(Convert.ToInt32(ds.Tables(0).Rows(c)("Restricted").ToString))
                FTables(c).IsDefault = CBool(Convert.ToInt32(ds.Tables(0).Rows(c)("IsDefault").ToString))
                If Convert.ToInt32(ds.Tables(0).Rows(c)("Active").ToString) = 0 Then
                    FTables(c).IsDeleted = True
                Else
                    FTables(c).IsDeleted = False
                End If
            Next c
            Return FTables
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Looks up a table by name and returns the UID of the first match, or the literal text
    ''' "Nothing" when no row has that name. AddNew tests for that text; other callers put it
    ''' straight into their queries as a UID.
    ''' </summary>
    Private Function GetFeeTableID(ByVal strTableName As String) As String
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE TableName = '" & Replace(strTableName, "'", "''") & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0)("UID").ToString
            Else
                Return "Nothing"
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the table name for a UID, or the text "Nothing" when no row has that UID; Find and
    ''' GetFee use it to fill TableName.
    ''' </summary>
    Private Function GetFeeTableName(ByVal TableID As String) As String
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE UID = '" & TableID & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0)("TableName").ToString
            Else
                Return "Nothing"
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns FeeTable.Active for a UID, or -1 when there is no row, so callers can tell a
    ''' deactivated table (0) from a missing one.
    ''' </summary>
    Private Function GetFeeTableStatus(ByVal TableID As String) As Integer
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE UID = '" & TableID & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return CInt(ds.Tables(0).Rows(0)("Active").ToString)
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns False when the table row is missing, so the fees of a missing table read back as
    ''' unrestricted; GetFeeTableDefault behaves the same way.
    ''' </summary>
    Private Function GetFeeTableRestriction(ByVal TableID As String) As Boolean
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE UID = '" & TableID & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return CBool(Convert.ToInt32(ds.Tables(0).Rows(0)("Restricted").ToString))
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function GetFeeTableDefault(ByVal TableID As String) As Boolean
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE UID = '" & TableID & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return CBool(ds.Tables(0).Rows(0)("IsDefault").ToString)
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the name of the first table with IsDefault = 1, or an empty string when no table has
    ''' it. Update clears the flag on every table before it sets it on one.
    ''' </summary>
    Public Function GetDefaultFeeTableName() As String
        Try
            Dim ds As New DataSet
            Dim strSQL As String

            strSQL = "SELECT * FROM FeeTable WHERE IsDefault = 1"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0)("TableName").ToString
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sets Active back to 1 on every table with this name; only FeeTable is changed.
    ''' </summary>
    Public Sub ReactivateFeeTable(ByVal TableName As String)
        Try
            Dim strSQL As String
            Dim bSuccess As Boolean

            strSQL = "UPDATE FeeTable SET Active = 1 WHERE TableName = '" & Replace(TableName, "'", "''") & "'"
            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If bSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Finds the band in this instance's table whose range holds Amount; TableName and Amount must
    ''' be set first.
    ''' </summary>
    Public Function GetFeeAmount() As Fee
        Try
            Dim strSQL As String
            Dim ds As DataSet

            ' BETWEEN includes both ends, so with Amount 200 both a 100–200 band and a 200–300
            ' band match. InvariantCulture makes 12.5 appear as 12.5 and not 12,5 in the SQL.
            strSQL = "SELECT * FROM Fees WHERE FeeTableUID = '" & GetFeeTableID(strFeeTable) & "' AND " & dblAmount.ToString(CultureInfo.InvariantCulture) & " BETWEEN StartAmount AND EndAmount"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            ' When no band covers the amount, the result is Nothing rather than an exception.
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            ' When bands overlap, only the first row returned is used; GetFee reloads it by FeeID
            ' to fill every property.
            Return GetFee(ds.Tables(0).Rows(0)("FeeID"))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Saves this instance as a new fee row. TableName, the amounts, FeeAmount and the rounding
    ''' settings must be set before the call.
    ''' </summary>
    Public Sub AddNew()
        Dim blnSuccess As Boolean
        Dim strNewUID As String
        Dim strSQL As String
        Dim strTableID As String

        Try
            ' The table is created on first use and takes this instance's Restricted and IsDefault
            ' flags; when the table already exists, those flags are not written here.
            strTableID = GetFeeTableID(strFeeTable)
            If strTableID = "Nothing" Then
                strTableID = AddNewTable(strFeeTable)
            End If

            ' The new FeeID is stored in UID only after the insert succeeds, so a failed AddNew
            ' leaves UID unchanged.
            strNewUID = Guid.NewGuid.ToString

            strSQL = "INSERT INTO Fees (FeeID, FeeTableUID, StartAmount, EndAmount, FeeAmount, AdditionalCharge, AutoRound, RoundType )"
            strSQL &= " VALUES('" & strNewUID & "','" & strTableID & "'," & dblStartAmount.ToString(CultureInfo.InvariantCulture) & "," & dblEndAmount.ToString(CultureInfo.InvariantCulture) & ",'" & Replace(strFeeAmount, "'", "''") & "'," & dblAdditionalCharge.ToString(CultureInfo.InvariantCulture) & "," & intRound & "," & intRoundType & ")"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            Else
                strUID = strNewUID
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Takes StartAmount, EndAmount, FeeAmount and UID from the Fee passed in, but
    ''' AdditionalCharge, the rounding settings, the flags and the table name from this instance.
    ''' </summary>
    Public Sub Update(ByVal Fee As Fee)
        Dim blnSuccess As Boolean
        Dim strSQL As String

        Try
            strSQL = "UPDATE Fees SET StartAmount = " & Fee.StartAmount.ToString(CultureInfo.InvariantCulture) & ", EndAmount = " & Fee.EndAmount.ToString(CultureInfo.InvariantCulture) & ", FeeAmount = '" & Replace(Fee.FeeAmount, "'", "''") & "', AdditionalCharge = " & dblAdditionalCharge.ToString(CultureInfo.InvariantCulture) & ", AutoRound = " & intRound & ", RoundType = " & intRoundType & " WHERE FeeID = '" & Replace(Fee.UID, "'", "''") & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            ' Setting IsDefault first clears the flag on every table, so this path leaves at most
            ' one table marked as default.
            If bIsDefault = 1 Then
                strSQL = "UPDATE FeeTable SET IsDefault = 0"
                blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            End If

            ' When IsDefault is False, the block above is skipped and blnSuccess still holds the
            ' passing result of the fee update, so this check passes.
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            ' The private GetFeeTableID of the parameter is called with this instance's table
            ' name, so the flags land on the table named by this instance's TableName.
            strSQL = "UPDATE FeeTable SET IsDefault = " & bIsDefault & ", Restricted = " & bRestricted & " WHERE UID = '" & Fee.GetFeeTableID(strFeeTable) & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Removes one fee row, found by the UID of the Fee passed in; the fee table row is left in
    ''' place.
    ''' </summary>
    Public Sub Delete(ByVal Fee As Fee)
        Dim blnSuccess As Boolean
        Dim strSQL As String

        Try
            strSQL = "DELETE FROM Fees WHERE FeeID = '" & Replace(Fee.UID, "'", "''") & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Removes a table and all of its fees. An unknown name resolves to the text "Nothing", which
    ''' is then used as the UID in every statement.
    ''' </summary>
    Public Sub DeleteTable(ByVal TableName As String)
        Dim strTableUID As String
        Dim oFee As Fee
        Dim blnSuccess As Boolean
        Dim strSQL As String
        Try
            ' A separate Fee that shares the same helper is used only for the name lookup.
            oFee = New Fee(data)
            strSQL = ""
            strTableUID = oFee.GetFeeTableID(TableName)

            ' The fees go first; then the table row is marked inactive, loses its default flag and
            ' is deleted. A failing step throws before the next one runs, so the earlier steps
            ' stay done.
            strSQL = "DELETE FROM Fees WHERE FeeTableUID = '" & strTableUID & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            strSQL = "UPDATE FeeTable Set Active = 0 WHERE UID = '" & strTableUID & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            strSQL = "UPDATE FeeTable Set IsDefault = 0 WHERE UID = '" & strTableUID & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If

            strSQL = "DELETE FROM FeeTable WHERE UID = '" & strTableUID & "'"
            blnSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If blnSuccess = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Both of these overloads ignore the Fee argument and search with this instance's fields; the
    ''' first one also adds no ordering.
    ''' </summary>
    Public Function Find(ByVal fee As Fee) As Fee()
        Return Find("", Direction.Ascending)
    End Function
    Public Function Find(ByVal fee As Fee, ByVal OrderBy As String) As Fee()
        Return Find(OrderBy, Direction.Ascending)
    End Function
    ''' <summary>
    ''' Returns every fee of this instance's table, filtered by range when EndAmount is not 0 and
    ''' sorted when OrderBy is given.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Fee()
        Try
            Dim ds As DataSet, strSQL As String, c As Integer
            Dim fees As Fee()

            fees = New Fee() {}

            strSQL = ""
            ' The whole band must lie inside StartAmount–EndAmount: with 0 and 500, a 100–200 band
            ' is returned but a 400–600 band is not.
            If dblEndAmount <> 0 Then strSQL = "StartAmount >= " & dblStartAmount.ToString(CultureInfo.InvariantCulture) & " AND EndAmount <= " & dblEndAmount.ToString(CultureInfo.InvariantCulture) & " AND "
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTableUID", GetFeeTableID(strFeeTable), DataType.oString)
            ' Cuts the text from one character before its last AND, so "X AND Y AND " becomes "X
            ' AND Y".
            If strSQL.IndexOf("AND") <> -1 Then strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)

            If strSQL <> "" Then
                strSQL = "SELECT * FROM Fees WHERE " & strSQL
            Else
                strSQL = "SELECT * FROM Fees " & strSQL
            End If

            ' The sort column goes through GetOrderByColumn, which throws ArgumentException for
            ' any name outside its list, so only known column names reach the SQL.
            If OrderBy <> "" Then
                Dim strOrderColumn As String = GetOrderByColumn(OrderBy)
                Select Case Direction
                    Case Direction.Ascending
                        strSQL &= " ORDER BY " & strOrderColumn & " ASC"
                    Case Direction.Descending
                        strSQL &= " ORDER BY " & strOrderColumn & " DESC"
                End Select
            End If

            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' ReDim to Count - 1 gives an empty array when nothing matches.
            ReDim fees(ds.Tables(0).Rows.Count - 1)

            For c = 0 To ds.Tables(0).Rows.Count - 1
                fees(c) = New Fee(data)
                fees(c).strUID = ds.Tables(0).Rows(c)("FeeID")
                ' Each row costs four more queries, one for each lookup helper: name, restriction,
                ' default flag and status.
                fees(c).TableName = GetFeeTableName(ds.Tables(0).Rows(c)("FeeTableUID"))
                fees(c).StartAmount = ds.Tables(0).Rows(c)("StartAmount")
                fees(c).EndAmount = ds.Tables(0).Rows(c)("EndAmount")
                fees(c).FeeAmount = ds.Tables(0).Rows(c)("FeeAmount")
                fees(c).AdditionalCharge = ds.Tables(0).Rows(c)("AdditionalCharge")
                fees(c).Restricted = GetFeeTableRestriction(ds.Tables(0).Rows(c)("FeeTableUID"))
                fees(c).RoundType = CType(ds.Tables(0).Rows(c)("RoundType"), Fee.RoundTypes)
                fees(c).Round = CType(ds.Tables(0).Rows(c)("AutoRound"), Fee.eRound)
                fees(c).IsDefault = GetFeeTableDefault(ds.Tables(0).Rows(c)("FeeTableUID"))
                ' A status of -1 (no table row) counts as not deleted; only 0 sets IsTableDeleted.
                If GetFeeTableStatus(ds.Tables(0).Rows(c)("FeeTableUID")) = 0 Then
                    fees(c).IsTableDeleted = True
                Else
                    fees(c).IsTableDeleted = False
                End If
            Next
            Find = fees
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Matches OrderBy against the fixed column list after trimming and ignoring case, and returns
    ''' the list's spelling, so " startamount " becomes "StartAmount".
    ''' </summary>
    Private Function GetOrderByColumn(ByVal OrderBy As String) As String
        Dim strColumns As String() = {"FeeID", "FeeTableUID", "StartAmount", "EndAmount", "FeeAmount", "AdditionalCharge", "AutoRound", "RoundType"}
        Dim strRequested As String = OrderBy.Trim()
        For Each strColumn As String In strColumns
            If String.Equals(strColumn, strRequested, StringComparison.OrdinalIgnoreCase) Then
                Return strColumn
            End If
        Next
        Throw New ArgumentException("Unknown sort column: " & OrderBy, "OrderBy")
    End Function
    ''' <summary>
    ''' Loads one fee by FeeID into a new Fee that shares this helper, and fills the table-level
    ''' flags from FeeTable.
    ''' </summary>
    Public Function GetFee(ByVal strUID As String) As Fee
        Try
            Dim ds As DataSet, strSQL As String
            Dim oFee As Fee
            oFee = New Fee(data)
            strSQL = "SELECT * FROM Fees WHERE FeeID = '" & Replace(strUID, "'", "''") & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            ' A missing FeeID throws ApplicationException, while GetFeeAmount returns Nothing when
            ' no band matches.
            If ds.Tables(0).Rows.Count = 0 Then Throw New ApplicationException("Fee does not exist!")

            oFee.strUID = ds.Tables(0).Rows(0)("FeeID").ToString
            oFee.TableName = GetFeeTableName(ds.Tables(0).Rows(0)("FeeTableUID"))
            ' Numbers are read through their text with CDbl, which parses using the current
            ' culture.
            oFee.StartAmount = CDbl(ds.Tables(0).Rows(0)("StartAmount").ToString)
            oFee.EndAmount = CDbl(ds.Tables(0).Rows(0)("EndAmount").ToString)
            oFee.FeeAmount = ds.Tables(0).Rows(0)("FeeAmount").ToString
            oFee.AdditionalCharge = CDbl(ds.Tables(0).Rows(0)("AdditionalCharge").ToString)
            oFee.Restricted = GetFeeTableRestriction(ds.Tables(0).Rows(0)("FeeTableUID"))

            oFee.RoundType = CType(ds.Tables(0).Rows(0)("RoundType"), Fee.RoundTypes)
            oFee.Round = CType(ds.Tables(0).Rows(0)("AutoRound"), Fee.eRound)
            oFee.IsDefault = GetFeeTableDefault(ds.Tables(0).Rows(0)("FeeTableUID"))
            If GetFeeTableStatus(ds.Tables(0).Rows(0)("FeeTableUID")) = 0 Then
                oFee.IsTableDeleted = True
            Else
                oFee.IsTableDeleted = False
            End If

            Return oFee
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Constructors & Destructors"
    ''' <summary>
    ''' Every Fee needs the helper. Nothing else is set here, so the numeric fields start at 0,
    ''' which makes Find skip its range filter until EndAmount is set.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
#End Region
End Class
