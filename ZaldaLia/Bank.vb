Imports PeldaLin

''' <summary>
''' One row of the Banks table, keyed by BankID. CustomerBanks rows point at it through their
''' BankID column.
''' </summary>
<Serializable()> Public Class Bank
    Private data As PeldaLinHelper

    Public Property BankID As String = ""
    Public Property BankName As String = ""
    Public Property Address1 As String = ""
    Public Property Address2 As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    Public Property Phone As String = ""
    Public Property Fax As String = ""
    Public Property RoutingNo As String = ""
    Public Property NSFCharge As Double = 0

    ''' <summary>
    ''' Returns a new object, or Nothing when no row has this BankID. This instance is not changed.
    ''' </summary>
    Public Function GetBank(ByVal BankID As String) As Bank
        Try
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString, "SELECT * FROM Banks WHERE BankID = @BankID", "DefaultDataSetName", 0, 0, "Default", "@BankID", BankID)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = ds.Tables(0).Rows(0)
            Dim objBank As New Bank(data)
            objBank.BankID = row("BankID").ToString
            objBank.BankName = row("BankName").ToString
            objBank.Address1 = row("Address1").ToString
            objBank.Address2 = row("Address2").ToString
            objBank.City = row("City").ToString
            objBank.State = row("State").ToString
            objBank.ZipCode = row("Zip").ToString
            objBank.Phone = row("Phone").ToString
            objBank.Fax = row("Fax").ToString
            objBank.RoutingNo = row("RoutingNo").ToString
            objBank.NSFCharge = CDbl(row("NSFCharge"))
            Return objBank
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
End Class
