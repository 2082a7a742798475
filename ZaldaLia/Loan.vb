' Maps one row of the Loans table to an object and back, with insert, update, soft or hard delete,
' restore, lookup by UID and search by example. Every query runs through the PeldaLinHelper given
' to the constructor. Rows are keyed by a GUID string held privately: AddNew and GetLoan set it,
' and Update, Delete, UnDelete and the image writers use it in their WHERE clauses. Four images
' are kept as TIFF bytes and written to their own columns in a second step, after the main insert
' or update. GetLoan also fills the customer, employer, bank, vehicle and reference objects
' through their own classes.
Imports System.Data.SqlClient
Imports System.Drawing
Imports PeldaLin

''' <summary>
''' A Loan object is used two ways: its property values are the data that AddNew and Update save,
''' and they are also the filters Find searches by; results come back as new Loan instances built by
''' GetLoan.
''' </summary>
Public Class Loan


    ''' <summary>
    ''' Used by every query here and passed on to each Loan, Customer, Employer, Bank, Vehicle and
    ''' LoanReference this class creates.
    ''' </summary>
    Private data As PeldaLinHelper 'connection
    ''' <summary>
    ''' Row key. Only AddNew and GetLoan assign it, so Update, Delete and UnDelete act on the row
    ''' this object was last saved as or loaded from.
    ''' </summary>
    Private strUID As String
    ''' <summary>
    ''' Filled only by GetLoan from the LastUsed column; nothing in this class writes it back.
    ''' </summary>
    Private dtLastUsed As DateTime
    ' Fields
    Public Property TransactionNumber As Integer = 0
    Public Property UserName As String = ""
    Public Property LocationID As String = ""
    Public Property CustomerUID As String = ""
    Public Property CustomerEmployerUID As String = ""
    Public Property CoApplicantUID As String = ""
    Public Property CoApplicantEmployerUID As String = ""
    Public Property BankUID As String = ""
    Public Property VehicleUID As String = ""
    Public Property BankAccountNo As String = ""
    Public Property BankCheckNo As String = ""
    Public Property LoanNumber As String = ""
    Public Property LoanDate As DateTime
    Public Property EndDate As DateTime
    Public Property LoanAmount As Double = 0
    ''' <summary>
    ''' Stored and filtered as its numeric value, so Payday_Loan goes to the database as 1.
    ''' </summary>
    Public Property LoanType As LoanTypes = LoanTypes.Payday_Loan
    Public Property LoanFee As String = ""
    Public Property LoanTerm As Integer = 14
    Public Property LoanFrequency As String = ""
    Public Property LoanRate As String = ""
    Public Property InterestCharge As Double = 0
    Public Property TotalLoanRepayment As Double = 0
    Public Property RateTable As String = ""
    Public Property APR As Double = 0
    Public Property DPR As Double = 0
    ''' <summary>
    ''' Written by Update and read by GetLoan, but not part of the AddNew insert.
    ''' </summary>
    Public Property Status As StatusCodes = StatusCodes.Great
    Public Property Notes As String = ""
    Public Property Customer As Customer = Nothing
    Public Property CustomerEmployer As Employer = Nothing
    Public Property CoApplicant As Customer = Nothing
    Public Property CoApplicantEmployer As Employer = Nothing
    Public Property Bank As Bank = Nothing
    Public Property Vehicle As Vehicle = Nothing
    Public Property References As LoanReference() = New LoanReference() {}
    ''' <summary>
    ''' Set from the Active column by GetLoan; Delete and UnDelete change the column directly
    ''' without touching this property.
    ''' </summary>
    Public Property Active As Boolean = True

    ''' <summary>
    ''' TIFF-encoded bytes behind the four image properties; these arrays, not Image objects, are
    ''' what the Add methods write and what GetLoan loads.
    ''' </summary>
    Private binPicArray As Byte()
    Private binPicArray2 As Byte()
    Private binAddImageArray As Byte()
    Private binAddImageArray2 As Byte()

    ' Images
    Private binPicture, binPicture2, binAddImage, binAddImage2 As Image


    ''' <summary>
    ''' Path text is saved in its own column, separately from the image bytes.
    ''' </summary>
    Public Property CheckImageS1Path As String
    Public Property CheckImageS2Path As String
    Public Property AdditionalImage1Path As String
    Public Property AdditionalImage2Path As String

    ''' <summary>
    ''' Replaceable after construction; every later query uses whichever helper is set here.
    ''' </summary>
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

    ''' <summary>
    ''' Each get decodes the stored bytes into a new Image, so a caller receives a separate object
    ''' on every read. Setting Nothing clears the bytes, and the next save turns that into an empty
    ''' column value.
    ''' </summary>
    Public Property CheckImageS1() As Image
        Get
            Return GetPicture(binPicArray)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim mstream As New System.IO.MemoryStream()
                    ' Re-encoding as TIFF means the stored bytes share one format, whatever format
                    ' the caller's Image came from.
                    value.Save(mstream, System.Drawing.Imaging.ImageFormat.Tiff)
                    binPicArray = mstream.ToArray()
                    binPicture = value
                    mstream.Flush()
                    mstream.Close()
                Catch ex As Exception
                    Throw ex
                End Try

            Else
                binPicArray = Nothing
                binPicture = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CheckImageS1, backed by binPicArray2 and saved to the CheckImageS2 column.
    ''' </summary>
    Public Property CheckImageS2() As Image
        Get
            Return GetPicture(binPicArray2)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim mstream As New System.IO.MemoryStream()
                    value.Save(mstream, System.Drawing.Imaging.ImageFormat.Tiff)
                    binPicArray2 = mstream.ToArray()
                    binPicture2 = value
                    mstream.Flush()
                    mstream.Close()
                Catch ex As Exception
                    Throw ex
                End Try

            Else
                binPicArray2 = Nothing
                binPicture2 = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CheckImageS1, backed by binAddImageArray and saved to the AddImage1 column.
    ''' </summary>
    Public Property AdditionalImage1() As Image
        Get
            Return GetPicture(binAddImageArray)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim mstream As New System.IO.MemoryStream()
                    value.Save(mstream, System.Drawing.Imaging.ImageFormat.Tiff)
                    binAddImageArray = mstream.ToArray()
                    binAddImage = value
                    mstream.Flush()
                    mstream.Close()
                Catch ex As Exception
                    Throw ex
                End Try

            Else
                binAddImageArray = Nothing
                binAddImage = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CheckImageS1, backed by binAddImageArray2 and saved to the AddImage2 column.
    ''' </summary>
    Public Property AdditionalImage2() As Image
        Get
            Return GetPicture(binAddImageArray2)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim mstream As New System.IO.MemoryStream()
                    value.Save(mstream, System.Drawing.Imaging.ImageFormat.Tiff)
                    binAddImageArray2 = mstream.ToArray()
                    binAddImage2 = value
                    mstream.Flush()
                    mstream.Close()
                Catch ex As Exception
                    Throw ex
                End Try

            Else
                binAddImageArray2 = Nothing
                binAddImage2 = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for a missing array. A failure whose Err.Number is 5 also gives Nothing;
    ''' Visual Basic assigns 5 to an ArgumentException, such as Image.FromStream raises for bytes
    ''' that are not an image. Any other failure is rethrown.
    ''' </summary>
    Private Function GetPicture(ByVal PictureData() As Byte) As Image
        Try
            If Not IsNothing(PictureData) Then
                Dim mstream As New System.IO.MemoryStream()
                mstream.Write(PictureData, 0, PictureData.Length)
                Return Image.FromStream(mstream)
            Else
                Return Nothing
            End If

        Catch ex As Exception When Err.Number <> 5
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs after the row exists, because it matches on UID. A non-empty array is written as a
    ''' binary parameter, and Nothing writes an empty string. A zero-length array changes nothing,
    ''' so the column keeps its previous value.
    ''' </summary>
    Private Sub AddPictureS1()
        Try

            If Not IsNothing(binPicArray) Then
                If binPicArray.Length > 0 Then
                    Dim bln As Boolean = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Loans SET CheckImageS1 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binPicArray)
                    If Not bln Then Throw (data.LastDataError.GetException)
                End If
            Else
                Dim bln As Boolean = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Loans SET CheckImageS1 = '' WHERE UID = '" & UID & "'")
                If Not bln Then Throw (data.LastDataError.GetException)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same three cases as AddPictureS1, applied to binPicArray2 and the CheckImageS2 column.
    ''' </summary>
    Private Sub AddPictureS2()
        Try

            If Not IsNothing(binPicArray2) Then
                If binPicArray2.Length > 0 Then
                    Dim bln As Boolean = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Loans SET CheckImageS2 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binPicArray2)
                    If Not bln Then Throw (data.LastDataError.GetException)
                End If
            Else
                Dim bln As Boolean = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Loans SET CheckImageS2 = '' WHERE UID = '" & UID & "'")
                If Not bln Then Throw (data.LastDataError.GetException)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same three cases as AddPictureS1, applied to binAddImageArray and the AddImage1 column.
    ''' </summary>
    Private Sub AddAdditionalImage1()
        Try

            If Not IsNothing(binAddImageArray) Then
                If binAddImageArray.Length > 0 Then
                    Dim bln As Boolean = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Loans SET AddImage1 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binAddImageArray)
                    If Not bln Then Throw (data.LastDataError.GetException)
                End If
            Else
                Dim bln As Boolean = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Loans SET AddImage1 = '' WHERE UID = '" & UID & "'")
                If Not bln Then Throw (data.LastDataError.GetException)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same three cases as AddPictureS1, applied to binAddImageArray2 and the AddImage2 column.
    ''' </summary>
    Private Sub AddAdditionalImage2()
        Try

            If Not IsNothing(binAddImageArray2) Then
                If binAddImageArray2.Length > 0 Then
                    Dim bln As Boolean = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Loans SET AddImage2 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binAddImageArray2)
                    If Not bln Then Throw (data.LastDataError.GetException)
                End If
            Else
                Dim bln As Boolean = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Loans SET AddImage2 = '' WHERE UID = '" & UID & "'")
                If Not bln Then Throw (data.LastDataError.GetException)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts under a freshly generated GUID.
    ''' </summary>
    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the next number for this LocationID without reserving it. With a highest TransactionNo
    ''' of 1041 it returns 1042, and with no loans at the location it returns 1000. Another insert
    ''' can take that number first, so the result is only a preview of what AddNew will assign.
    ''' </summary>
    Public Function GetNextTransactionNumber() As Integer
        Try
            Dim strSQL As String = "SELECT MAX(TransactionNo) FROM Loans WHERE LocationID = '" & rq(LocationID) & "'"
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                If Not IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                    Return ds.Tables(0).Rows(0)(0) + 1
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
    ''' With OverrideUID True the row is inserted under the existing strUID, which only GetLoan or
    ''' an earlier AddNew will have set; otherwise a new GUID is used.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim bln As Boolean
            Dim strSQL As String
            Dim newUID As String
            If Not OverrideUID Then
                newUID = Guid.NewGuid().ToString()
            Else
                newUID = strUID
            End If

            ' Any TransactionNumber set by the caller is replaced. The number is MAX+1 within
            ' this LocationID, worked out in the same statement as the insert, so two clerks at
            ' one location cannot both take the same one.
            strSQL = ""
            strSQL += "INSERT INTO Loans ("
            strSQL += "UID"
            strSQL += ",LocationID"
            strSQL += ",CustomerUID"
            strSQL += ",CustomerEmployerUID"
            strSQL += ",CoApplicantUID"
            strSQL += ",CoApplicantEmployerUID"
            strSQL += ",BankUID"
            strSQL += ",VehicleUID"
            strSQL += ",UserName"
            strSQL += ",BankAccountNo"
            strSQL += ",BankCheckNo"
            strSQL += ",LoanNumber"
            strSQL += ",LoanDate"
            strSQL += ",EndDate"
            strSQL += ",LoanAmount"
            strSQL += ",LoanType"
            strSQL += ",LoanFee"
            strSQL += ",LoanTerm"
            strSQL += ",LoanFrequency"
            strSQL += ",LoanRate"
            strSQL += ",InterestCharge"
            strSQL += ",TotalLoanRepayment"
            strSQL += ",RateTable"
            strSQL += ",APR"
            strSQL += ",DPR"
            strSQL += ",Notes"
            strSQL += ",CheckImageS1Path"
            strSQL += ",CheckImageS2Path"
            strSQL += ",AddImage1Path"
            strSQL += ",AddImage2Path"
            ' Status and Active are absent from this column list, so the insert does not store
            ' this object's values for them.
            strSQL += ",TransactionNo"
            strSQL += ")"
            strSQL += " SELECT '" & newUID & "'"
            strSQL += ",'" & rq(LocationID) & "'"
            strSQL += ",'" & rq(CustomerUID) & "'"
            strSQL += ",'" & rq(CustomerEmployerUID) & "'"
            strSQL += ",'" & rq(CoApplicantUID) & "'"
            strSQL += ",'" & rq(CoApplicantEmployerUID) & "'"
            strSQL += ",'" & rq(BankUID) & "'"
            strSQL += ",'" & rq(VehicleUID) & "'"
            strSQL += ",'" & rq(UserName) & "'"
            strSQL += ",'" & rq(BankAccountNo) & "'"
            strSQL += ",'" & rq(BankCheckNo) & "'"
            strSQL += ",'" & rq(LoanNumber) & "'"
            strSQL += ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, LoanDate) & "'"
            strSQL += ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, EndDate) & "'"
            ' InvariantCulture keeps a dot as the decimal separator. For example, 1234.5 stays
            ' 1234.5; under a comma culture it would become 1234,5, which splits into two values
            ' in the list.
            strSQL += "," & LoanAmount.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += "," & LoanType & ""
            strSQL += ",'" & rq(LoanFee) & "'"
            strSQL += "," & LoanTerm & ""
            strSQL += ",'" & rq(LoanFrequency) & "'"
            strSQL += ",'" & rq(LoanRate) & "'"
            strSQL += "," & InterestCharge.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += "," & TotalLoanRepayment.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",'" & rq(RateTable) & "'"
            strSQL += "," & APR.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += "," & DPR.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",'" & rq(Notes) & "'"
            strSQL += ",'" & rq(CheckImageS1Path) & "'"
            strSQL += ",'" & rq(CheckImageS2Path) & "'"
            strSQL += ",'" & rq(AdditionalImage1Path) & "'"
            strSQL += ",'" & rq(AdditionalImage2Path) & "'"
            ' MAX over no matching rows still yields one row holding NULL, so the first loan at a
            ' location gets 1000; after 1041, the next loan gets 1042.
            strSQL += ",COALESCE(MAX(TransactionNo) + 1, 1000)"
            strSQL += " FROM Loans WHERE LocationID = '" & rq(LocationID) & "'"
            ' Two clerks adding at once can deadlock on the number; the one the server stops runs
            ' the insert again.
            Do
                ' Each pass reruns the whole statement, so the number is recomputed against the
                ' rows that exist at that moment. An error whose message lacks "deadlock" in any
                ' letter case ends the loop.
                bln = data.ExecuteNonQuery(data.GetConnectionString(), strSQL)
            Loop Until bln OrElse Not data.LastDataError.GetException.Message.ToLower.Contains("deadlock")
            If Not bln Then Throw (data.LastDataError.GetException)
            ' Reads back the number the server assigned, finding the new row by its UID through a
            ' parameter, so this object matches the stored row.
            TransactionNumber = data.ExecuteDataset(data.GetConnectionString(), "SELECT TransactionNo FROM Loans WHERE UID = @UID", "DefaultDataSetName", 0, 0, "Default", "@UID", newUID).Tables(0).Rows(0)(0)

            ' strUID has to be set before the image writers run, because each of them targets the
            ' row by UID.
            strUID = newUID
            AddPictureS1()
            AddPictureS2()
            AddAdditionalImage1()
            AddAdditionalImage2()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every listed column of the row matching UID with this object's values,
    ''' TransactionNumber included as it stands, then rewrites all four image columns. Active is
    ''' left to Delete and UnDelete.
    ''' </summary>
    Public Sub Update()
        Try
            Dim bln As Boolean
            Dim strSQL As String
            strSQL = ""
            strSQL = "UPDATE Loans SET CustomerUID = '" & rq(CustomerUID) & "'"
            strSQL += ",LocationID = '" & rq(LocationID) & "'"
            strSQL += ",TransactionNo = " & TransactionNumber & ""
            strSQL += ",CustomerEmployerUID = '" & rq(CustomerEmployerUID) & "'"
            strSQL += ",CoApplicantUID = '" & rq(CoApplicantUID) & "'"
            strSQL += ",CoApplicantEmployerUID = '" & rq(CoApplicantEmployerUID) & "'"
            strSQL += ",BankUID = '" & rq(BankUID) & "'"
            strSQL += ",VehicleUID = '" & rq(VehicleUID) & "'"
            strSQL += ",UserName = '" & rq(UserName) & "'"
            strSQL += ",BankAccountNo = '" & rq(BankAccountNo) & "'"
            strSQL += ",BankCheckNo = '" & rq(BankCheckNo) & "'"
            strSQL += ",LoanNumber = '" & rq(LoanNumber) & "'"
            strSQL += ",LoanDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, LoanDate) & "'"
            strSQL += ",EndDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, EndDate) & "'"
            strSQL += ",LoanAmount = " & LoanAmount.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",LoanType = " & LoanType & ""
            strSQL += ",LoanFee = '" & rq(LoanFee) & "'"
            strSQL += ",LoanTerm = " & LoanTerm & ""
            strSQL += ",LoanFrequency = '" & rq(LoanFrequency) & "'"
            strSQL += ",LoanRate = '" & rq(LoanRate) & "'"
            strSQL += ",InterestCharge = " & InterestCharge.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",TotalLoanRepayment = " & TotalLoanRepayment.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",RateTable = '" & rq(RateTable) & "'"
            strSQL += ",APR = " & APR.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",DPR = " & DPR.ToString(CultureInfo.InvariantCulture) & ""
            strSQL += ",Status = " & Status & ""
            strSQL += ",Notes = '" & rq(Notes) & "'"
            strSQL += ",CheckImageS1Path = '" & rq(CheckImageS1Path) & "'"
            strSQL += ",CheckImageS2Path = '" & rq(CheckImageS2Path) & "'"
            strSQL += ",AddImage1Path = '" & rq(AdditionalImage1Path) & "'"
            strSQL += ",AddImage2Path = '" & rq(AdditionalImage2Path) & "'"
            strSQL += " WHERE UID = '" & UID & "'"
            bln = data.ExecuteNonQuery(data.GetConnectionString(), strSQL)
            If Not bln Then Throw (data.LastDataError.GetException)
            ' Images follow the main update, so a property set to Nothing clears its column here
            ' as well.
            AddPictureS1()
            AddPictureS2()
            AddAdditionalImage1()
            AddAdditionalImage2()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' The overloads fill in defaults: no ordering, Ascending, and at most 100 rows unless TopN is
    ''' given.
    ''' </summary>
    Public Function Find() As Loan()
        Return Find("", Loan.Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String) As Loan()
        Return Find(OrderBy, Loan.Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Loan.Direction) As Loan()
        Return Find(OrderBy, Direction, 100)
    End Function

    Public Function Find(ByVal TopN As Integer) As Loan()
        Return Find("", Loan.Direction.Ascending, TopN)
    End Function

    ''' <summary>
    ''' Search by example. Each criteria property of this object is handed to BuildSQLStatement to
    ''' form part of the WHERE clause. Each matching row is then reloaded in full through GetLoan,
    ''' so a search costs one query plus one per loan, plus that loan's related lookups.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Loan.Direction, ByVal TopN As Integer) As Loan()
        Try
            ' Zero means no practical limit: it becomes TOP 1000000000.
            If TopN = 0 Then TopN = 1000000000
            Dim loans(-1) As Loan
            Dim strSQL As String = ""

            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerUID", CustomerUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerEmployerUID", CustomerEmployerUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "CoApplicantUID", CoApplicantUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "CoApplicantEmployerUID", CoApplicantEmployerUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "BankUID", BankUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "VehicleUID", VehicleUID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "BankAccountNo", BankAccountNo, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "LoanNumber", LoanNumber, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "LoanDate", CStr(LoanDate), DataType.oDateTime)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "LoanType", CInt(LoanType), DataType.oNumber)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "BankCheckNo", BankCheckNo, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "BankCheckNo", BankCheckNo, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "LocationID", LocationID, DataType.oString)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "TransactionNo", TransactionNumber, DataType.oNumber)
            strSQL += BuildSQLStatement(data.LoginInfo.DatabaseType, "UserName", UserName, DataType.oString)

            If Not (strSQL = "") Then
                strSQL = "SELECT TOP " & TopN & " * FROM Loans WHERE " & strSQL
            Else
                strSQL = "SELECT TOP " & TopN & " * FROM Loans " & strSQL
            End If
            ' Cuts the text at the last AND and the one character before it. A clause list such as
            ' "LocationID = 'A' AND " therefore loses its trailing connective before ORDER BY is
            ' appended.
            If Not strSQL.IndexOf("AND") = -1 Then strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            ' Direction is appended once after the whole column list, so it applies only to the
            ' last column. For example, "LoanDate, LoanAmount" with Descending sorts LoanDate
            ' ascending and LoanAmount descending. A Direction value other than the two members
            ' adds no ORDER BY.
            If Not OrderBy = "" Then
                Select Case Direction
                    Case Loan.Direction.Ascending
                        strSQL += " ORDER BY " & QuoteOrderBy(OrderBy) & " ASC"
                    Case Loan.Direction.Descending
                        strSQL += " ORDER BY " & QuoteOrderBy(OrderBy) & " DESC"
                End Select
            End If
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), strSQL)
            ReDim loans(ds.Tables(0).Rows.Count - 1)
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                loans(i) = New Loan(data)
                loans(i) = GetLoan(ds.Tables(0).Rows(i)("UID"))
            Next
            Return loans
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas and brackets each trimmed name, doubling any ] inside it, so "LoanDate,
    ''' Loan]X" becomes "[LoanDate], [Loan]]X]".
    ''' </summary>
    Private Function QuoteOrderBy(ByVal OrderBy As String) As String
        Dim parts As String() = OrderBy.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = "[" & parts(i).Trim().Replace("]", "]]") & "]"
        Next
        Return String.Join(", ", parts)
    End Function

    ''' <summary>
    ''' Returns a new Loan filled from the row with this UID, or Nothing when no row exists. Text
    ''' column values are converted implicitly into the Double, Date, Integer and enum properties.
    ''' The parameter shadows the strUID field, so the row key is set on lm explicitly.
    ''' </summary>
    Public Function GetLoan(ByVal strUID As String) As Loan
        Try
            Dim lm As New Loan(data)
            Dim strSQL As String = "SELECT TOP 1 * FROM Loans WHERE UID = '" & rq(strUID) & "'"
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), strSQL)
            If ds.Tables(0).Rows.Count = 0 Then
                'no loan found
                Return Nothing
            Else
                'loan found
                lm.strUID = ds.Tables(0).Rows(0)("UID").ToString()
                lm.LocationID = ds.Tables(0).Rows(0)("LocationID").ToString()
                lm.TransactionNumber = ds.Tables(0).Rows(0)("TransactionNo").ToString()
                lm.CustomerUID = ds.Tables(0).Rows(0)("CustomerUID").ToString()
                lm.CustomerEmployerUID = ds.Tables(0).Rows(0)("CustomerEmployerUID").ToString()
                lm.CoApplicantUID = ds.Tables(0).Rows(0)("CoApplicantUID").ToString()
                lm.CoApplicantEmployerUID = ds.Tables(0).Rows(0)("CoApplicantEmployerUID").ToString()
                lm.BankUID = ds.Tables(0).Rows(0)("BankUID").ToString()
                lm.VehicleUID = ds.Tables(0).Rows(0)("VehicleUID").ToString()
                lm.UserName = ds.Tables(0).Rows(0)("UserName").ToString()
                lm.BankAccountNo = ds.Tables(0).Rows(0)("BankAccountNo").ToString()
                lm.BankCheckNo = ds.Tables(0).Rows(0)("BankCheckNo").ToString()
                lm.LoanNumber = ds.Tables(0).Rows(0)("LoanNumber").ToString()
                lm.LoanDate = ds.Tables(0).Rows(0)("LoanDate").ToString()
                lm.EndDate = ds.Tables(0).Rows(0)("EndDate").ToString()
                lm.LoanAmount = ds.Tables(0).Rows(0)("LoanAmount").ToString()
                lm.LoanType = ds.Tables(0).Rows(0)("LoanType").ToString()
                lm.LoanFee = ds.Tables(0).Rows(0)("LoanFee").ToString()
                lm.LoanTerm = ds.Tables(0).Rows(0)("LoanTerm").ToString()
                lm.LoanFrequency = ds.Tables(0).Rows(0)("LoanFrequency").ToString()
                lm.LoanRate = ds.Tables(0).Rows(0)("LoanRate").ToString()
                lm.InterestCharge = ds.Tables(0).Rows(0)("InterestCharge").ToString()
                lm.TotalLoanRepayment = ds.Tables(0).Rows(0)("TotalLoanRepayment").ToString()
                lm.APR = ds.Tables(0).Rows(0)("APR").ToString()
                lm.DPR = ds.Tables(0).Rows(0)("DPR").ToString()
                lm.RateTable = ds.Tables(0).Rows(0)("RateTable").ToString()
                lm.Status = ds.Tables(0).Rows(0)("Status").ToString()
                lm.Notes = ds.Tables(0).Rows(0)("Notes").ToString()

                ' Image bytes go straight into the backing arrays, so the image properties decode
                ' them only when read.
                lm.binPicArray = DirectCast(ds.Tables(0).Rows(0)("CheckImageS1"), Byte())
                lm.binPicArray2 = DirectCast(ds.Tables(0).Rows(0)("CheckImageS2"), Byte())
                lm.CheckImageS1Path = ds.Tables(0).Rows(0)("CheckImageS1Path")
                lm.CheckImageS2Path = ds.Tables(0).Rows(0)("CheckImageS2Path")

                lm.binAddImageArray = DirectCast(ds.Tables(0).Rows(0)("AddImage1"), Byte())
                lm.binAddImageArray2 = DirectCast(ds.Tables(0).Rows(0)("AddImage2"), Byte())
                lm.AdditionalImage1Path = ds.Tables(0).Rows(0)("AddImage1Path")
                lm.AdditionalImage2Path = ds.Tables(0).Rows(0)("AddImage2Path")

                lm.dtLastUsed = ds.Tables(0).Rows(0)("LastUsed")
                lm.Active = Convert.ToBoolean(ds.Tables(0).Rows(0)("Active"))
                ' The helper objects used for these lookups are stored in this instance's own
                ' Customer, CustomerEmployer, CoApplicant, CoApplicantEmployer, Bank and Vehicle
                ' properties, replacing what those held; only the lookup results go to lm.
                Customer = New Customer(Me.data)
                lm.Customer = Customer.GetCustomer(ds.Tables(0).Rows(0)("CustomerUID").ToString())
                Me.CustomerEmployer = New Employer(Me.data)
                lm.CustomerEmployer = Me.CustomerEmployer.GetEmployer(ds.Tables(0).Rows(0)("CustomerEmployerUID").ToString())
                CoApplicant = New Customer(Me.data)
                lm.CoApplicant = Me.CoApplicant.GetCustomer(ds.Tables(0).Rows(0)("CoApplicantUID").ToString())
                Me.CoApplicantEmployer = New Employer(Me.data)
                lm.CoApplicantEmployer = Me.CoApplicantEmployer.GetEmployer(ds.Tables(0).Rows(0)("CoApplicantEmployerUID").ToString())
                Bank = New Bank(Me.data)
                lm.Bank = Me.Bank.GetBank(ds.Tables(0).Rows(0)("BankUID").ToString())
                Vehicle = New Vehicle(Me.data)
                lm.Vehicle = Me.Vehicle.GetVehicle(ds.Tables(0).Rows(0)("VehicleUID").ToString())
                ' References are found by using the customer's UID as the ReferenceUID filter of a
                ' LoanReference search.
                Dim olr As New LoanReference(Me.data)
                olr.ReferenceUID = lm.CustomerUID
                lm.References = olr.Find()
                Return lm
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Soft delete by default: the row stays and is marked inactive.
    ''' </summary>
    Public Sub Delete()

        Try
            Delete(False)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' True removes the row outright; False sets Active to 0, which UnDelete can reverse. Both use
    ''' strUID, so they reach a row only after AddNew or GetLoan has set it.
    ''' </summary>
    Public Sub Delete(ByVal MakePermanent As Boolean)

        Try
            Dim bln As Boolean
            Dim strSQL As String
            strSQL = ""
            Select Case MakePermanent
                Case True
                    strSQL = "DELETE FROM Loans WHERE UID = '" & strUID & "'"
                Case False
                    strSQL = "UPDATE Loans SET Active = 0 WHERE UID = '" & strUID & "'"
            End Select

            bln = data.ExecuteNonQuery(data.GetConnectionString(), strSQL)
            If Not bln Then Throw (data.LastDataError.GetException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Sets Active back to 1 for the row in strUID; a permanently deleted row has nothing to
    ''' restore.
    ''' </summary>
    Public Sub UnDelete()
        Try
            Dim bln As Boolean
            Dim strSQL As String
            strSQL = ""
            strSQL = "UPDATE Loans SET Active = 1 WHERE UID = '" & strUID & "'"

            bln = data.ExecuteNonQuery(data.GetConnectionString(), strSQL)
            If Not bln Then Throw (data.LastDataError.GetException)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Every query of this instance goes through this helper until DataConnection replaces it.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub

    ' Nested Types
    Public Enum Direction As Integer
        ''' <summary>
        ''' Only these two values produce an ORDER BY in Find.
        ''' </summary>
        Ascending = &H1
        Descending = &H2
    End Enum

    ' Nested Types
    Public Enum LoanTypes As Integer
        ''' <summary>
        ''' Stored as 1 or 2 in the LoanType column.
        ''' </summary>
        Payday_Loan = &H1
        Title_Loan = &H2
    End Enum

    ' Nested Types
    Public Enum StatusCodes As Integer
        ''' <summary>
        ''' Stored in the Status column by Update and read back by GetLoan.
        ''' </summary>
        Great = &H1
        Good = &H2
        Fair = &H3
        Poor = &H4
    End Enum

End Class
