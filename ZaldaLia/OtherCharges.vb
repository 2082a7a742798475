Imports PeldaLin
''' <summary>
''' One row of the OtherCharges table, linked to a transaction by TransactionID. Each instance is
''' both the record and its data-access gateway: every query runs through the PeldaLinHelper given
''' to the constructor, and the finders return new instances that share that helper.
''' </summary>
Public Class OtherCharges
    Private data As PeldaLinHelper
    ''' <summary>
    ''' Set only by AddNew or the finder methods, since UID is read-only from outside.
    ''' </summary>
    Private strUID As String
    Private strTransID As String
    Private strItemName As String
    Private strItemDescription As String
    Private intQuantity As Integer
    Private dblPriceEach As Double

    Public Property DataConnection() As PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal Value As PeldaLinHelper)
            data = Value
        End Set
    End Property

    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    Public Property TransactionID() As String
        Get
            Return strTransID
        End Get
        Set(ByVal Value As String)
            strTransID = Value
        End Set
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

    Public Property Quantity() As Integer
        Get
            Return intQuantity
        End Get
        Set(ByVal Value As Integer)
            intQuantity = Value
        End Set
    End Property

    Public Property PriceEach() As Double
        Get
            Return dblPriceEach
        End Get
        Set(ByVal Value As Double)
            dblPriceEach = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no row matches and reads only the first row. strUID is assigned
    ''' directly because UID has no setter. The PriceEa column maps to PriceEach.
    ''' </summary>
    Public Function GetOtherCharge(ByVal strUID As String) As OtherCharges
        Try
            Dim query As String, ds As DataSet
            Dim OtherCH As OtherCharges = Nothing
            query = "SELECT * FROM OtherCharges WHERE UID = '" & rq(strUID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString(), query)
            If ds.Tables(0).Rows.Count > 0 Then
                OtherCH = New OtherCharges(data)
                OtherCH.strUID = ds.Tables(0).Rows(0)("UID")
                OtherCH.TransactionID = ds.Tables(0).Rows(0)("TransactionID")
                OtherCH.ItemName = ds.Tables(0).Rows(0)("ItemName")
                OtherCH.ItemDescription = ds.Tables(0).Rows(0)("ItemDescription")
                OtherCH.Quantity = ds.Tables(0).Rows(0)("Quantity")
                OtherCH.PriceEach = ds.Tables(0).Rows(0)("PriceEa")
            End If
            Return OtherCH
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty array, not Nothing, when there are no rows. ReDim Preserve grows the array
    ''' by one slot per row.
    ''' </summary>
    Public Function GetOtherCharges(ByVal TransactionID As String) As OtherCharges()
        Try
            Dim query As String, ds As DataSet, i As Integer
            Dim OtherCH() As OtherCharges = New OtherCharges() {}
            query = "SELECT * FROM OtherCharges WHERE TransactionID = '" & rq(TransactionID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString(), query)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ReDim Preserve OtherCH(i)
                OtherCH(i) = New OtherCharges(data)
                OtherCH(i).strUID = ds.Tables(0).Rows(i)("UID")
                OtherCH(i).TransactionID = ds.Tables(0).Rows(i)("TransactionID")
                OtherCH(i).ItemName = ds.Tables(0).Rows(i)("ItemName")
                OtherCH(i).ItemDescription = ds.Tables(0).Rows(i)("ItemDescription")
                OtherCH(i).Quantity = ds.Tables(0).Rows(i)("Quantity")
                OtherCH(i).PriceEach = ds.Tables(0).Rows(i)("PriceEa")
            Next
            Return OtherCH
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Filters on this instance's TransactionID, so that must be set first. Sums Quantity × PriceEa
    ''' over the rows. Example: rows (2, 3.5) and (1, 10) give 17.
    ''' </summary>
    Public Function GetOtherChargesTotal() As Double
        Try
            Dim query As String, ds As DataSet, i As Integer
            Dim total As Double = 0
            query = "SELECT * FROM OtherCharges WHERE TransactionID = '" & rq(TransactionID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString(), query)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                total += (Convert.ToInt32(ds.Tables(0).Rows(i)("Quantity")) * Convert.ToDouble(ds.Tables(0).Rows(i)("PriceEa")))
            Next
            Return total
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub AddNew()
        Try
            ' Always generates a new GUID for the row.
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' When OverrideUID is True, the current strUID is reused, for example one loaded by a finder.
    ''' Otherwise a new GUID is made. strUID is only replaced after a successful insert, so a failed
    ''' insert keeps the old value. The price uses InvariantCulture so the SQL always has "." as the
    ''' decimal separator.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim sql As String, success As Boolean, strNewUID As String
            If Not OverrideUID Then
                strNewUID = Guid.NewGuid().ToString()
            Else
                strNewUID = strUID
            End If
            sql = "INSERT INTO OtherCharges (UID, TransactionID, ItemName, ItemDescription, Quantity, PriceEa)"
            sql += " VALUES('" & rq(strNewUID) & "','" & rq(strTransID) & "','" & rq(strItemName) & "','" & rq(strItemDescription) & "'," & intQuantity & "," & dblPriceEach.ToString(CultureInfo.InvariantCulture) & ")"
            success = data.ExecuteNonQuery(data.GetConnectionString(), sql)
            ' On failure, the helper's last recorded error is turned into an exception and thrown.
            If Not success Then
                Throw data.LastDataError.GetException
            Else
                strUID = strNewUID
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the argument's fields, matched by its UID, but runs through this instance's
    ''' connection. Private fields of another instance are reachable here because both are the same
    ''' class.
    ''' </summary>
    Public Sub Update(ByVal OtherCharges As OtherCharges)
        Try
            Dim sql As String, success As Boolean
            sql = "UPDATE OtherCharges SET TransactionID = '" & rq(OtherCharges.strTransID) & "', ItemName = '" & rq(OtherCharges.strItemName) & _
                  "', ItemDescription = '" & rq(OtherCharges.strItemDescription) & "', Quantity = " & OtherCharges.intQuantity & ", PriceEa = " & OtherCharges.dblPriceEach.ToString(CultureInfo.InvariantCulture) & _
                  " WHERE UID = '" & rq(OtherCharges.strUID) & "'"
            success = data.ExecuteNonQuery(data.GetConnectionString(), sql)
            If Not success Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row with the argument's UID through this instance's connection.
    ''' </summary>
    Public Sub Delete(ByVal OtherCharges As OtherCharges)
        Try
            Dim sql As String, success As Boolean
            sql = "DELETE FROM OtherCharges WHERE UID = '" & rq(OtherCharges.strUID) & "'"
            success = data.ExecuteNonQuery(data.GetConnectionString(), sql)
            If Not success Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Every query uses data.GetConnectionString(), so the helper must be supplied before any
    ''' method is called.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
End Class
