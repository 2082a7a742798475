' Persists cash-drawer ledger rows. Each instance holds one row's values and can insert them with
' AddNew, delete that row by UID with Remove, or delete every row of its drawer with RemoveAll.
' GetDrawerEntries reads all rows of a drawer back into new instances. All SQL runs through the
' PeldaLinHelper passed to the constructor, and the instances built by GetDrawerEntries share that
' same helper.
Imports System.IO.StringReader
Imports PeldaLin

''' <summary>
''' One ledger row of the DrawerEntries table. Build it with a PeldaLinHelper. UID is filled only by
''' AddNew or by GetDrawerEntries.
''' </summary>
Public Class DrawerEntries
    Private data As PeldaLinHelper

    ''' <summary>
    ''' AddNew writes these numbers into the EntryType column as plain integers, so renumbering a
    ''' member would change the meaning of rows already stored.
    ''' </summary>
    Public Enum eEntryType
        OpeningBalance = 1
        NewTransaction = 2
        VoidedTransaction = 3
        Manual = 4
    End Enum

    Private m_UID As String = ""
    Private m_DrawerID As String = 0
    Private m_EntryDate As Date = Now
    Private m_EntryAmount As Double = 0
    Private m_EntryType As Integer = 0
    Private m_TransactionID As String = ""
    Private m_Memo As String = ""

    Public ReadOnly Property UID() As String
        Get
            Return m_UID
        End Get
    End Property

    Public Property DrawerID() As String
        Get
            Return m_DrawerID
        End Get
        Set(ByVal Value As String)
            m_DrawerID = Value
        End Set
    End Property

    Public Property EntryDate() As DateTime
        Get
            Return m_EntryDate
        End Get
        Set(ByVal Value As DateTime)
            m_EntryDate = Value
        End Set
    End Property

    Public Property EntryAmount() As Double
        Get
            Return m_EntryAmount
        End Get
        Set(ByVal Value As Double)
            m_EntryAmount = Value
        End Set
    End Property

    Public Property EntryType() As eEntryType
        Get
            Return m_EntryType
        End Get
        Set(ByVal Value As eEntryType)
            m_EntryType = Value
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

    Public Property Memo() As String
        Get
            Return m_Memo
        End Get
        Set(ByVal Value As String)
            m_Memo = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a zero amount is rejected, so negative entries pass. The GUID is assigned to m_UID
    ''' before the insert runs, so if the insert fails UID still holds the new, unsaved value.
    ''' </summary>
    Public Sub AddNew()
        Try
            Dim sSQL As String = ""

            If m_EntryAmount = 0 Then
                Throw New Exception("You must specify a valid entry amount")
            End If

            m_UID = System.Guid.NewGuid.ToString()

            sSQL = "INSERT INTO DrawerEntries (UID, DrawerID, EntryDate, EntryAmount, EntryType, " & _
                "TransactionID, Memo)"
            ' EntryAmount uses the invariant culture so the SQL literal always has a period, e.g.
            ' 12.5 stays 12.5 even where the current culture writes 12,5. The date goes through
            ' ConvertToDateTime with the connection's database type.
            sSQL = sSQL & " VALUES('" & m_UID & "','" & rq(m_DrawerID) & "','" & ConvertToDateTime(data.LoginInfo.DatabaseType, m_EntryDate) & "'," & _
                m_EntryAmount.ToString(CultureInfo.InvariantCulture) & "," & m_EntryType & ",'" & rq(m_TransactionID) & "','" & rq(m_Memo) & "')"

            Dim bSuccessful As Boolean

            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString, sSQL)

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the single row whose UID equals m_UID, so the instance needs a UID from AddNew or
    ''' GetDrawerEntries.
    ''' </summary>
    Public Sub Remove()
        Dim bSuccessful As Boolean

        Try
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString, "DELETE FROM DrawerEntries WHERE UID = '" & m_UID & "'")

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clears every entry for this instance's DrawerID, not just this row.
    ''' </summary>
    Public Sub RemoveAll()
        Dim bSuccessful As Boolean

        Try
            bSuccessful = data.ExecuteNonQuery(data.GetConnectionString, "DELETE FROM DrawerEntries WHERE DrawerID = '" & rq(m_DrawerID) & "'")

            If bSuccessful = False Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads all rows for the DrawerID argument and uses nothing from this instance except its data
    ''' helper. With no matching rows the loop never runs and Nothing is returned, not an empty
    ''' array.
    ''' </summary>
    Public Function GetDrawerEntries(ByVal DrawerID As String) As DrawerEntries()
        Dim ds As New DataSet
        Dim rv() As DrawerEntries = Nothing
        Dim i As Integer

        Try
            ds = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM DrawerEntries WHERE DrawerID = '" & rq(DrawerID) & "'")

            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' The array grows by one element per row.
                ReDim Preserve rv(i)
                rv(i) = New DrawerEntries(data)

                ' The private fields are set directly because UID has no setter. Row values are
                ' assigned without conversion, so the column types must fit these field types.
                rv(i).m_UID = ds.Tables(0).Rows(i).Item("UID")
                rv(i).m_DrawerID = ds.Tables(0).Rows(i).Item("DrawerID")
                rv(i).m_EntryDate = ds.Tables(0).Rows(i).Item("EntryDate")
                rv(i).m_EntryAmount = ds.Tables(0).Rows(i).Item("EntryAmount")
                rv(i).m_EntryType = ds.Tables(0).Rows(i).Item("EntryType")
                rv(i).m_TransactionID = ds.Tables(0).Rows(i).Item("TransactionID")
                rv(i).m_Memo = ds.Tables(0).Rows(i).Item("Memo")
            Next

            Return rv
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
End Class
