' Collects the transactions linked to a customer, company or bank and rebuilds each one as a
' Transaction with its related objects loaded. Callers set any of Customer, Company and Bank, then
' call Find; a transaction matches when any one of the held ids equals its own. Find runs one
' parameterised query that joins Transactions to CustBanks. For each row it then calls the lookup
' methods of Bank, Customer, Company and Check and attaches the results to a new Transaction.
Imports PeldaLin

<Serializable()> Public Class History
#Region "Private Class Vars"
    Private data As PeldaLinHelper
    Private strUID As String
    Private oCustomer As Customer
    Private oCompany As Company
    Private oBank As Bank
#End Region

#Region "Public Class Properties"
    Public ReadOnly Property UID() As String
        Get
            UID = strUID
        End Get
    End Property
    ''' <summary>
    ''' Customer, Company and Bank are the search criteria for Find; any of them may be left unset.
    ''' </summary>
    Public Property Customer() As Customer
        Get
            Customer = oCustomer
        End Get
        Set(ByVal value As Customer)
            oCustomer = value
        End Set
    End Property
    Public Property Company() As Company
        Get
            Company = oCompany
        End Get
        Set(ByVal value As Company)
            oCompany = value
        End Set
    End Property
    Public Property Bank() As Bank
        Get
            Bank = oBank
        End Get
        Set(ByVal value As Bank)
            oBank = value
        End Set
    End Property
#End Region

    Public Function Find() As Transaction()
        Try
            Dim strSQL As String, c As Integer
            Dim Trans As Transaction()
            Dim Cust As Customer()
            Dim Comp As Company()
            Dim banks As Bank()
            Dim chk As Check()
            Dim ds As DataSet

            ' The bank id comes through CustBanks, and COALESCE gives an empty bank id to a
            ' transaction with no linked bank. Results are ordered by transaction date, then
            ' transaction number.
            strSQL = "SELECT Transactions.CustomerID, Transactions.CompanyID, Transactions.CheckID, Transactions.UserName, COALESCE(CustBanks.BankID, '') AS BankID" & _
                " FROM Transactions LEFT JOIN CustBanks ON CustBanks.UID = Transactions.BankID" & _
                " WHERE Transactions.CustomerID = @CustomerID OR Transactions.CompanyID = @CompanyID OR CustBanks.BankID = @BankID" & _
                " ORDER BY Transactions.TransDate, Transactions.TransactionNo"
            Trans = New Transaction() {}
            Cust = New Customer() {}
            Comp = New Company() {}
            banks = New Bank() {}
            chk = New Check() {}

            ' UID is cleared on every Find and is not set again.
            strUID = ""
            ' An id that is not held is sent as NULL, which matches no row.
            ds = data.ExecuteDataset(data.GetConnectionString(), strSQL, "DefaultDataSetName", 0, 0, "Default", "@CustomerID", oCustomer?.UID, "@CompanyID", oCompany?.UID, "@BankID", oBank?.BankID)
            ' All five arrays are sized to the row count, so no rows gives empty arrays.
            ReDim Trans(ds.Tables(0).Rows.Count - 1), Cust(ds.Tables(0).Rows.Count - 1), Comp(ds.Tables(0).Rows.Count - 1), banks(ds.Tables(0).Rows.Count - 1), chk(ds.Tables(0).Rows.Count - 1)
            For c = 0 To ds.Tables(0).Rows.Count - 1
                ' These fresh instances only serve to call each class's lookup method, and the
                ' object each lookup returns then replaces them.
                Trans(c) = New Transaction(data)
                Cust(c) = New Customer(data)
                Comp(c) = New Company(data)
                banks(c) = New Bank(data)
                chk(c) = New Check(data)
                banks(c) = banks(c).GetBank(ds.Tables(0).Rows(c)("BankID"))
                Cust(c) = Cust(c).GetCustomer(ds.Tables(0).Rows(c)("CustomerID"))
                Comp(c) = Comp(c).GetCompany(ds.Tables(0).Rows(c)("CompanyID"))
                chk(c) = chk(c).GetCheck(ds.Tables(0).Rows(c)("CheckID"))
                Trans(c).UserName = ds.Tables(0).Rows(c)("UserName")
                Trans(c).Customer = Cust(c)
                Trans(c).Company = Comp(c)
                Trans(c).Bank = banks(c)
                Trans(c).Check = chk(c)
            Next

            Find = Trans
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub
End Class
