' Maps rows of the OtherChargesList table to instances of this class and back, building SQL text
' by hand and running it through the PeldaLinHelper passed to the constructor. Each instance
' doubles as a record (UID, name, description, price) and as a gateway whose own field values
' drive filtering in Find and the values written by AddNew and Update. Every object these methods
' create is given the same helper, so results can be used directly for later Update or Delete
' calls. Database failures from non-query calls surface as the helper's last data error exception.
Imports PeldaLin

Public Class OtherChargesList

#Region " Class Variables "

    ''' <summary>
    ''' Supplies the database type, connection string and execution calls used by every query here;
    ''' set only by the constructor.
    ''' </summary>
    Private data As PeldaLinHelper
    Private strUID As String
    Private strItemName As String
    Private strItemDescription As String
    Private dblDefaultPrice As Double

    ''' <summary>
    ''' Whitelist for ORDER BY: only these names can reach the SQL, in this exact spelling.
    ''' </summary>
    Private Shared ReadOnly SortColumns() As String = {"UID", "ItemName", "ItemDescription", "DefaultPrice"}

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Read-only to callers; filled only from a fetched row or after a successful AddNew.
    ''' </summary>
    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    Public Property ItemName() As String
        Get
            Return strItemName
        End Get
        Set(ByVal Value As String)
            strItemName = Value
        End Set
    End Property

    Public Property ItemDescription() As String
        Get
            Return strItemDescription
        End Get
        Set(ByVal Value As String)
            strItemDescription = Value
        End Set
    End Property

    Public Property DefaultPrice() As Double
        Get
            Return dblDefaultPrice
        End Get
        Set(ByVal Value As Double)
            dblDefaultPrice = Value
        End Set
    End Property

#End Region

#Region " Public Enumerations "

    ''' <summary>
    ''' Find appends an ORDER BY only for these two values; any other value leaves the query
    ''' unsorted.
    ''' </summary>
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum

#End Region

#Region " Public Methods "

    Public Function Find() As OtherChargesList()
        Return Find("", Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String) As OtherChargesList()
        Return Find(OrderBy, Direction.Ascending)
    End Function

    ''' <summary>
    ''' Builds a WHERE clause from this instance's ItemName, ItemDescription and DefaultPrice,
    ''' optionally sorts, and returns one new object per matching row.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As OtherChargesList()
        Try

            Dim otherchargeslists(-1) As OtherChargesList
            Dim strSQL As String
            strSQL = ""
            strSQL = strSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "ItemName", Me.ItemName, Main.DataType.oString, True)
            strSQL = strSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "ItemDescription", Me.ItemDescription, Main.DataType.oString)
            strSQL = strSQL & BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultPrice", Me.DefaultPrice, Main.DataType.oNumber)
            ' With no criteria the query selects the whole table.
            If strSQL <> "" Then
                strSQL = "SELECT * FROM OtherChargesList WHERE " & strSQL
            Else
                strSQL = "SELECT * FROM OtherChargesList " & strSQL
            End If
            ' Cuts the text from the last "AND" onward, plus the one character before it, so
            ' nothing trails the final condition.
            If strSQL.IndexOf("AND") <> -1 Then
                strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            End If
            If OrderBy <> "" Then
                ' Throws ArgumentException for an unknown name, so Find fails before any query
                ' runs.
                Dim strSortColumn As String = GetSortColumn(OrderBy)
                Select Case Direction
                    Case Direction.Ascending
                        strSQL = strSQL & " ORDER BY " & strSortColumn & " ASC"
                    Case Direction.Descending
                        strSQL = strSQL & " ORDER BY " & strSortColumn & " DESC"
                End Select
            End If
            Dim ds As DataSet
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' With zero rows this becomes ReDim(-1), so an empty array is returned, not Nothing.
            ReDim otherchargeslists(ds.Tables(0).Rows.Count - 1)
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                otherchargeslists(i) = New OtherChargesList(data)
                ' UID has no setter, so the backing field is written directly.
                otherchargeslists(i).strUID = ds.Tables(0).Rows(i)("UID")
                otherchargeslists(i).ItemName = ds.Tables(0).Rows(i)("ItemName")
                otherchargeslists(i).ItemDescription = ds.Tables(0).Rows(i)("ItemDescription")
                otherchargeslists(i).DefaultPrice = ds.Tables(0).Rows(i)("DefaultPrice")
            Next
            Return otherchargeslists

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no row has this UID; otherwise maps the first row returned.
    ''' </summary>
    Public Function GetOtherCharge(ByVal UID As String) As OtherChargesList
        Try

            Dim otherchargeslist As OtherChargesList = Nothing
            ' Doubling single quotes keeps the value inside the literal, e.g. O'Brien becomes
            ' 'O''Brien'.
            Dim strSQL As String = "SELECT * FROM OtherChargesList WHERE UID = '" & Replace(UID, "'", "''") & "'"
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                otherchargeslist = New OtherChargesList(data)
                otherchargeslist.strUID = ds.Tables(0).Rows(0)("UID")
                otherchargeslist.ItemName = ds.Tables(0).Rows(0)("ItemName")
                otherchargeslist.ItemDescription = ds.Tables(0).Rows(0)("ItemDescription")
                otherchargeslist.DefaultPrice = ds.Tables(0).Rows(0)("DefaultPrice")
            End If
            Return otherchargeslist

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads every row with no filter or ordering; an empty table yields a zero-length array.
    ''' </summary>
    Public Function GetAllOtherCharges() As OtherChargesList()
        Try

            Dim OtherChargesList(-1) As OtherChargesList
            Dim strSQL As String
            strSQL = "SELECT * FROM OtherChargesList"

            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)

            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Grows the array by one slot per row, keeping earlier entries.
                ReDim Preserve OtherChargesList(i)

                OtherChargesList(i) = New OtherChargesList(data)
                OtherChargesList(i).strUID = ds.Tables(0).Rows(i)("UID")
                OtherChargesList(i).ItemName = ds.Tables(0).Rows(i)("ItemName")
                OtherChargesList(i).ItemDescription = ds.Tables(0).Rows(i)("ItemDescription")
                OtherChargesList(i).DefaultPrice = ds.Tables(0).Rows(i)("DefaultPrice")
            Next

            Return OtherChargesList

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts this instance as a new row under a fresh GUID.
    ''' </summary>
    Public Sub AddNew()
        Try

            Dim ok As Boolean
            Dim strGUID As String
            Dim strSQL As String
            strGUID = Guid.NewGuid.ToString
            strSQL = "INSERT INTO OtherChargesList (UID, ItemName, ItemDescription, DefaultPrice)"
            ' Invariant culture keeps a point as the decimal separator, so 12.5 is written as 12.5
            ' and not 12,5 under cultures that use a comma.
            strSQL = strSQL & " VALUES('" & strGUID & "','" & Replace(strItemName, "'", "''") & "','" & Replace(strItemDescription, "'", "''") & "'," & dblDefaultPrice.ToString(CultureInfo.InvariantCulture) & ")"
            ok = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ok Then Throw data.LastDataError.GetException
            ' UID is set only after the insert succeeds, so a failed insert leaves it unchanged.
            strUID = strGUID

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes this instance's name, description and price into the row whose UID is the argument's,
    ''' not this instance's.
    ''' </summary>
    Public Sub Update(ByVal OtherChargesList As OtherChargesList)
        Try

            Dim ok As Boolean
            Dim strSQL As String
            strSQL = "UPDATE OtherChargesList SET " _
             & "ItemName = '" & Replace(strItemName, "'", "''") _
             & "', ItemDescription = '" & Replace(strItemDescription, "'", "''") _
             & "', DefaultPrice = " & dblDefaultPrice.ToString(CultureInfo.InvariantCulture) _
             & " WHERE UID = '" & Replace(OtherChargesList.UID, "'", "''") & "'"
            ok = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ok Then Throw data.LastDataError.GetException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Delete(ByVal OtherChargesList As OtherChargesList)
        Try

            Dim ok As Boolean
            ' Removes the row matching the argument's UID; this instance's own fields play no
            ' part.
            Dim strSQL As String = "DELETE FROM OtherChargesList WHERE UID = '" & Replace(OtherChargesList.UID, "'", "''") & "'"
            ok = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ok Then Throw data.LastDataError.GetException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub

    ''' <summary>
    ''' Matches case-insensitively after trimming and returns the canonical spelling, e.g. "
    ''' itemname " gives "ItemName".
    ''' </summary>
    Private Shared Function GetSortColumn(ByVal OrderBy As String) As String
        Dim strRequested As String = OrderBy.Trim()
        For Each strColumn As String In SortColumns
            If String.Equals(strColumn, strRequested, StringComparison.OrdinalIgnoreCase) Then
                Return strColumn
            End If
        Next
        Throw New ArgumentException("Unknown sort column.", "OrderBy")
    End Function
End Class
