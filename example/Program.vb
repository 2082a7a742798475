Imports System.Globalization
Imports PeldaLin

''' <summary>
''' What a store does with the library: saves its location, adds a customer, records a check
''' (Check + Transaction) and finds the transaction back. The database is the MariaDB that
''' scripts/db.sh starts, read from the same settings.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns the environment variable when it is set and non-empty, otherwise the given default,
    ''' so an unset variable and an empty one both fall back.
    ''' </summary>
    Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Sub Main()
        ' Set before anything is parsed or printed, so CInt of the port and ToShortDateString
        ' below follow en-US rules whatever the machine's culture is.
        CultureInfo.CurrentCulture = New CultureInfo("en-US")
        Dim data As New PeldaLinHelper
        Dim login As New PeldaLinHelper.eLoginInfo
        login.Server = "127.0.0.1"
        ' CInt throws if ZALDALIA_DB_PORT holds something that is not a number.
        login.ServerPort = CInt(Setting("ZALDALIA_DB_PORT", "3307"))
        login.Database = Setting("ZALDALIA_DB_NAME", "zaldalia")
        login.UserName = Setting("ZALDALIA_DB_USER", "zaldalia")
        login.Password = Setting("ZALDALIA_DB_PASSWORD", "zaldalia")
        login.DatabaseType = PeldaLinHelper.eDataBaseType.MYSQL
        data.LoginInfo = login
        data.DataBaseType = PeldaLinHelper.eDataBaseType.MYSQL

        Dim store As New ZaldaLia.Location(data)
        store.CompanyName = "Main Street Check Cashing"
        store.Address1 = "100 Main Street"
        store.City = "Austin"
        store.State = "TX"
        store.ZipCode = "78701"
        store.Phone.PhoneNumber = "512-555-0100"
        store.StoreNumber = "1"
        ' The check and the transaction below take store.UID as their LocationID, so the location
        ' is saved before either of them is built.
        store.AddNew()
        Console.WriteLine("Location saved: " & store.CompanyName & " (" & store.UID & ")")

        Dim customer As New ZaldaLia.Customer(data)
        customer.FirstName = "Maria"
        customer.LastName = "Lopez"
        customer.Address1 = "12 Elm Street"
        customer.City = "Austin"
        customer.State = "TX"
        customer.IDNumber = "TX1234567"
        customer.AddNew()
        Console.WriteLine("Customer added: " & customer.FirstName & " " & customer.LastName & " (" & customer.UID & ")")

        Dim check As New ZaldaLia.Check(data)
        check.LocationID = store.UID
        check.CheckNo = "1001"
        check.TransAmount = "250.00"
        check.TransFee = "7.50"
        ' Equals TransAmount minus TransFee (250.00 - 7.50 = 242.50), written by hand and not
        ' computed here.
        check.TotalAmount = "242.50"
        check.RawMICR = "T021000021T 123456789U 1001"
        ' The check is saved before any transaction exists, so its TransID is filled in
        ' afterwards.
        check.AddNew()

        Dim transaction As New ZaldaLia.Transaction(data)
        transaction.LocationID = store.UID
        transaction.UserName = "clerk"
        transaction.Customer = customer
        transaction.Check = check
        transaction.AddNew()
        ' Reads the transaction's ID after transaction.AddNew, then Update writes the link back
        ' onto the stored check.
        check.TransID = transaction.TransactionID
        check.Update()
        Console.WriteLine("Check " & check.CheckNo & " recorded as transaction " & transaction.TransactionNumber)

        ' A fresh Transaction with only LocationID and Customer set is used for Find, and each
        ' result it returns is printed.
        Dim search As New ZaldaLia.Transaction(data)
        search.LocationID = store.UID
        search.Customer = customer
        For Each found As ZaldaLia.Transaction In search.Find()
            ' The company name comes from the local store object, not from the found transaction.
            Console.WriteLine("Found transaction " & found.TransactionNumber & " of " & found.TransDate.ToShortDateString & ": " &
                found.Customer.FirstName & " " & found.Customer.LastName & ", check " & found.Check.CheckNo &
                " for " & found.Check.TransAmount & " at " & store.CompanyName & " by " & found.UserName)
        Next
    End Sub
End Module
