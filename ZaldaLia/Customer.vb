' Maps one row of the Customers table to an object and back, and also serves as a query-by-example
' searcher over that table. A caller fills the fields and calls AddNew or Update. Those build SQL
' text from every field, then write the three image byte arrays in separate parameterised UPDATE
' statements keyed by the UID. The Find families take this instance's own field values as search
' criteria and collect the matching CustomerID values. They then load each match with one more
' query through GetCustomer or GetCustomerNoImages. All database work goes through the
' PeldaLinHelper kept in data, which is handed on to every Customer and CustomerNotes object this
' class creates.
Imports System.Drawing
Imports PeldaLin

''' <summary>
''' The Guid attribute fixes the COM class identity, so changing it breaks existing COM
''' registrations. With ClassInterfaceType.AutoDual the COM interface is generated from the public
''' members in declaration order, so inserting or reordering public members changes the layout seen
''' by early-bound COM clients.
''' </summary>
<Serializable(), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("B33509A1-08C9-4fa9-BCAE-ED8D5BE54040")> Public Class Customer

#Region "Enumerations"
    ''' <summary>
    ''' Sort direction for the Find families. Neither member is zero, so any other value adds no
    ''' ORDER BY in Find and FindNoImages, and leaves the paging variants on their default " ASC".
    ''' </summary>
    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum
    ''' <summary>
    ''' Stored in the Sex column as its integer value; None = 0 is what a new object holds, because
    ''' intSex starts at zero.
    ''' </summary>
    Public Enum Sexes
        None = 0
        Male = 1
        Female = 2
    End Enum
    ''' <summary>
    ''' New customers start as Individual, because intCustomerType is initialised to Individual.
    ''' </summary>
    Public Enum CustomerTypes
        Individual = 1
        Corporate = 2
    End Enum
    ''' <summary>
    ''' Neither member is zero, yet an unset HomeOwnership property holds 0. AddNew and Update
    ''' concatenate it as a number, so an unset value is written to the database as 0.
    ''' </summary>
    Public Enum HomeOwnerships
        Own = 1
        Rent = 2
    End Enum
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Helper that carries the connection string, database type and error state for every query
    ''' here. It must be set, through the constructor or DataConnection, before any database method
    ''' runs. GetCustomer, the Find families and HasDocuments pass this same instance to the objects
    ''' they create.
    ''' </summary>
    Dim data As PeldaLinHelper
    Dim strUID As String 'Created on Add. ID must remain the same through the life of the Customer.
    Dim strBankID As String
    Dim strCompanyID As String
    Dim strFirstName As String
    Dim strMiddleInit As String
    Dim strLastName As String
    Dim strAddress1 As String
    Dim strAddress2 As String
    Dim strCity As String
    Dim strState As String
    Dim strZipCode As String
    Dim strHomePhone As String
    Dim strWorkPhone As String
    Dim strSSN As String
    Dim strIDNo As String
    Dim strIssuedBy As String
    Dim strIDType As String
    Dim strFeeTable As String
    ''' <summary>
    ''' Date of birth kept as text, exactly as given to the DOB setter. The setter stores "" for
    ''' anything IsDate rejects, so a non-empty value has always passed IsDate. The field starts as
    ''' Nothing, which VB string comparison treats as equal to "", so AddNew and Update write NULL
    ''' for a customer whose DOB was never set.
    ''' </summary>
    Dim dtDOB As String
    ''' <summary>
    ''' Licence expiry kept as text. Unlike DOB it is always written as a quoted string, so a value
    ''' the setter rejected is stored as '' rather than NULL.
    ''' </summary>
    Dim dtDLExp As String
    Dim intSex As Integer
    ''' <summary>
    ''' Filled only by GetCustomer and GetCustomerNoImages from the Active column. Delete and
    ''' UnDelete change the database row but not this field, so an object already in memory keeps
    ''' its old Active value until it is reloaded.
    ''' </summary>
    Dim bActive As Boolean
    Dim intCustomerType As Integer = CustomerTypes.Individual
    ''' <summary>
    ''' Held as an Integer and concatenated into AddNew's SQL as a plain number. Update does not
    ''' include the DummyMode column, and neither loader reads it.
    ''' </summary>
    Dim bDummyMode As Integer
    ''' <summary>
    ''' Written to SQL as Math.Abs(CInt(value)): VB converts True to -1, so True is stored as 1 and
    ''' False as 0.
    ''' </summary>
    Dim bOFACVerified As Boolean = False
    Dim binPicture As Image
    ''' <summary>
    ''' Bytes that AddPicture sends to the Picture column and that the Picture getter decodes. They
    ''' are JPEG when set through the Picture property, and raw column bytes when loaded by
    ''' GetCustomer. Nothing or a zero-length array means AddPicture writes nothing.
    ''' </summary>
    Dim binPicArray() As Byte
    Dim binImage1 As Image
    Dim binImgArray1() As Byte
    Dim binImage2 As Image
    Dim binImgArray2() As Byte
    ''' <summary>
    ''' Path text stored in its own column, separate from the image bytes. The three path properties
    ''' are saved by AddNew and Update even when the matching byte array is Nothing.
    ''' </summary>
    Public Property PicturePath As String
    Public Property AdditionalImage1Path As String
    Public Property AdditionalImage2Path As String
    Public Property DefaultConductor As String
    Public Property DefaultCheckType As String
    ''' <summary>
    ''' Filled by both loaders through CustomerNotes.GetCustomerNotes with this customer's UID.
    ''' AddNew and Update do not write notes back.
    ''' </summary>
    Public Property CustomerNotes As CustomerNotes()
    Public Property RFID As String = ""
    ''' <summary>
    ''' MaxDailyLimit and Credit are formatted with the invariant culture in SQL, so a decimal
    ''' separator never becomes a comma.
    ''' </summary>
    Public Property MaxDailyLimit As Double
    ''' <summary>
    ''' Set only by the paging finds, as the 1-based position inside the returned page. It is 0 on
    ''' objects from any other source.
    ''' </summary>
    Public Property RowNumber As Integer = 0
    Public Property Credit As Double = 0
    Public Property CellPhone As String = ""
    Public Property Email As String = ""
    Public Property AccountNumber As String = ""
    Public Property Notes As String = ""
    Public Property HomeOwnership As HomeOwnerships
    Public Property HomePayment As String = ""
    Public Property HomeLength As String = ""
#End Region

#Region "Properties"

    ''' <summary>
    ''' Lets a caller replace the helper after construction. Objects created later by the Find
    ''' methods or GetCustomer receive whichever helper is current at the time of the call.
    ''' </summary>
    Public Property DataConnection() As PeldaLinHelper
        Get
            DataConnection = data
        End Get
        Set(ByVal Value As PeldaLinHelper)
            data = Value
        End Set
    End Property

    Dim dtLastUsed As DateTime
    ''' <summary>
    ''' Read-only. It is filled only by the two loaders from the LastUsed column, and AddNew and
    ''' Update never write that column, so a new object reports DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property LastUsed() As DateTime
        Get
            Return dtLastUsed
        End Get
    End Property

    ''' <summary>
    ''' Read-only. strUID is assigned only after AddNew's INSERT succeeds, or by the loaders from
    ''' CustomerID. It is the key for Update, HasBadChecks, HasDocuments and the image writes.
    ''' </summary>
    Public ReadOnly Property UID() As String
        Get
            UID = strUID
        End Get
    End Property

    Public Property BankID() As String
        Get
            BankID = strBankID
        End Get
        Set(ByVal Value As String)
            strBankID = Value
        End Set
    End Property

    Public Property CompanyID() As String
        Get
            CompanyID = strCompanyID
        End Get
        Set(ByVal Value As String)
            strCompanyID = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            FirstName = strFirstName
        End Get
        Set(ByVal Value As String)
            strFirstName = Value
        End Set
    End Property

    Public Property MiddleInitial() As String
        Get
            MiddleInitial = strMiddleInit
        End Get
        Set(ByVal Value As String)
            strMiddleInit = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            LastName = strLastName
        End Get
        Set(ByVal Value As String)
            strLastName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = strAddress1
        End Get
        Set(ByVal Value As String)
            strAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = strAddress2
        End Get
        Set(ByVal Value As String)
            strAddress2 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = strCity
        End Get
        Set(ByVal Value As String)
            strCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            State = strState
        End Get
        Set(ByVal Value As String)
            strState = Value
        End Set
    End Property

    Public Property ZipCode() As String
        Get
            ZipCode = strZipCode
        End Get
        Set(ByVal Value As String)
            strZipCode = Value
        End Set
    End Property

    Public Property HomePhone() As String
        Get
            HomePhone = strHomePhone
        End Get
        Set(ByVal Value As String)
            strHomePhone = Value
        End Set
    End Property

    Public Property WorkPhone() As String
        Get
            WorkPhone = strWorkPhone
        End Get
        Set(ByVal Value As String)
            strWorkPhone = Value
        End Set
    End Property

    Public Property IDNumber() As String
        Get
            IDNumber = strIDNo
        End Get
        Set(ByVal Value As String)
            strIDNo = Value
        End Set
    End Property

    Public Property IDType() As String
        Get
            IDType = strIDType
        End Get
        Set(ByVal Value As String)
            strIDType = Value
        End Set
    End Property

    Public Property IssuedBy() As String
        Get
            IssuedBy = strIssuedBy
        End Get
        Set(ByVal Value As String)
            strIssuedBy = Value
        End Set
    End Property

    Public Property DLExpireDate() As String
        Get
            DLExpireDate = dtDLExp
        End Get
        Set(ByVal Value As String)
            ' IsDate judges the text by the current culture's date rules. The accepted text is
            ' kept unchanged rather than normalised, and text such as "abc" becomes "".
            If IsDate(Value) Then
                dtDLExp = Value
            Else
                dtDLExp = ""
            End If
        End Set
    End Property

    Public Property FeeTable() As String
        Get
            FeeTable = strFeeTable
        End Get
        Set(ByVal Value As String)
            strFeeTable = Value
        End Set
    End Property

    Public Property SSN() As String
        Get
            SSN = strSSN
        End Get
        Set(ByVal Value As String)
            strSSN = Value
        End Set
    End Property

    Public Property DOB() As String
        Get
            DOB = dtDOB
        End Get
        Set(ByVal Value As String)
            ' Same filtering as DLExpireDate. The kept text is converted for the database only at
            ' write time, by ConvertToDateTime in AddNew and Update.
            If IsDate(Value) Then
                dtDOB = Value
            Else
                dtDOB = ""
            End If
        End Set
    End Property

    Public Property Sex() As Sexes
        Get
            ' Assigns the stored integer to the enum without a range check, so a column value
            ' outside 0 to 2 is returned as an unnamed Sexes value.
            Sex = intSex
        End Get
        Set(ByVal Value As Sexes)
            intSex = Value
        End Set
    End Property

    Public Property CustomerType() As CustomerTypes
        Get
            CustomerType = intCustomerType
        End Get
        Set(ByVal Value As CustomerTypes)
            intCustomerType = Value
        End Set
    End Property

    Public Property OFACVerified() As Boolean
        Get
            OFACVerified = bOFACVerified
        End Get
        Set(ByVal Value As Boolean)
            bOFACVerified = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, because Active changes go through Delete and UnDelete, which work on the database
    ''' row rather than on this object.
    ''' </summary>
    Public ReadOnly Property Active() As Boolean
        Get
            Active = bActive
        End Get
    End Property

    Public Property Picture() As Image
        Get
            Try
                ' Decodes binPicArray on every read, so each call returns a new Image object. For
                ' objects from GetCustomerNoImages the array is Nothing, and GetPicture then
                ' returns Nothing instead of throwing.
                Return GetPicture(binPicArray)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal Value As Image)
            Try
                ' A non-Nothing image is re-encoded as JPEG whatever its source format. The bytes
                ' are stored in binPicArray and written to the database only on the next AddNew or
                ' Update.
                If Not IsNothing(Value) Then
                    Dim ms As New IO.MemoryStream
                    Value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binPicArray = ms.ToArray
                    binPicture = Value
                    ms.Flush()
                    ms.Close()
                Else
                    ' Clearing the property empties only the in-memory copy. AddPicture skips
                    ' Nothing, so the stored picture remains until DeleteCustomerPicture is
                    ' called.
                    binPicArray = Nothing
                    binPicture = Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Set
    End Property

    Public Property AdditionalImage1() As Image
        Get
            Try
                ' Works like Picture but over binImgArray1. AddImage persists it to the AddImage1
                ' column, and DeleteCustomerID clears that column.
                Return GetPicture(binImgArray1)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal Value As Image)
            ' The Nothing check sits outside the Try here, unlike Picture's setter. The outcome is
            ' the same: an encoding failure propagates to the caller and leaves the previous bytes
            ' in place.
            If Not IsNothing(Value) Then
                Try
                    Dim ms As New IO.MemoryStream
                    Value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binImgArray1 = ms.ToArray
                    binImage1 = Value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binImgArray1 = Nothing
                binImage1 = Nothing
            End If
        End Set
    End Property

    Public Property AdditionalImage2() As Image
        Get
            Try
                ' Works like Picture but over binImgArray2. AddImage2 persists it to the AddImage2
                ' column, and DeleteFingerprintImage clears that column.
                Return GetPicture(binImgArray2)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal Value As Image)
            If Not IsNothing(Value) Then
                Try
                    Dim ms As New IO.MemoryStream
                    Value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binImgArray2 = ms.ToArray
                    binImage2 = Value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binImgArray2 = Nothing
                binImage2 = Nothing
            End If
        End Set
    End Property

    Public Property HasDocuments As Boolean
        Get
            ' Every read runs a fresh documents query through the shared helper, using this
            ' object's UID, so the result reflects the database at the moment of the call.
            Dim doc As New CustomerDocuments(data)
            Dim colDocuments As CustomerDocuments()
            colDocuments = doc.GetDocuments(UID)
            If colDocuments.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property DummyMode() As Integer
        Get
            ' Integer despite the b prefix. A customer loaded by GetCustomer or
            ' GetCustomerNoImages reports 0 here, because neither loader reads the DummyMode
            ' column.
            DummyMode = bDummyMode
        End Get
        Set(ByVal Value As Integer)
            bDummyMode = Value
        End Set
    End Property
#End Region

#Region "Methods"

    Public Sub AddNew()
        Try
            ' Always generates a fresh GUID as the new row's CustomerID.
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts this object as a new Customers row, then writes any non-empty image arrays to that
    ''' row. A failure anywhere is rethrown to the caller.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim bResult As Boolean
            Dim strsql As String
            Dim strNewUID As String
            ' With OverrideUID the existing strUID is inserted again. strUID is set only by an
            ' earlier AddNew or by a loader, so this path needs an object that has one. Without
            ' the override a new GUID is used, for example one shaped like 3f2c…-…, formatted by
            ' Guid.ToString with hyphens.
            If Not OverrideUID Then
                strNewUID = Guid.NewGuid.ToString
            Else
                strNewUID = strUID
            End If
            strsql = ""
            ' The 39 column names here must stay in the same order as the 39 values in both VALUES
            ' branches below. Adding a column means editing all three lists.
            strsql &= "INSERT INTO Customers ("
            strsql &= "CustomerID"
            strsql &= ",CompanyID"
            strsql &= ",BankID"
            strsql &= ",CustomerFirst"
            strsql &= ",CustomerMI"
            strsql &= ",CustomerLast"
            strsql &= ",CustomerAddress1"
            strsql &= ",CustomerAddress2"
            strsql &= ",CustomerCity"
            strsql &= ",CustomerState"
            strsql &= ",CustomerZipCode"
            strsql &= ",CustomerPhone"
            strsql &= ",CustomerWork"
            strsql &= ",SSN"
            strsql &= ",IDNo"
            strsql &= ",IDType"
            strsql &= ",DOB"
            strsql &= ",Sex"
            strsql &= ",CustomerType"
            strsql &= ",DummyMode"
            strsql &= ",IssuedBy"
            strsql &= ",FeeTable"
            strsql &= ",DLExpireDate"
            strsql &= ",OFACVerified"
            strsql &= ",PicturePath"
            strsql &= ",AddImage1Path"
            strsql &= ",AddImage2Path"
            strsql &= ",DefaultConductor"
            strsql &= ",DefaultCheckType"
            strsql &= ",RFID"
            strsql &= ",MaxDailyLimit"
            strsql &= ",Credit"
            strsql &= ",AccountNumber"
            strsql &= ",CustomerCell"
            strsql &= ",CustomerEmail"
            strsql &= ",Notes"
            strsql &= ",HomeOwnership"
            strsql &= ",HomePayment"
            strsql &= ",HomeLength"
            strsql &= ")"
            ' Two near-identical VALUES lists that differ only in the DOB entry: a converted,
            ' quoted date when dtDOB is non-empty, and the literal NULL otherwise.
            If dtDOB <> "" Then
                ' Text values are passed through rq and wrapped in single quotes. Numeric and enum
                ' values are concatenated bare.
                strsql &= " VALUES('" & rq(strNewUID) & "'"
                strsql &= ",'" & rq(strCompanyID) & "'"
                strsql &= ",'" & rq(strBankID) & "'"
                strsql &= ",'" & rq(strFirstName) & "'"
                strsql &= ",'" & rq(strMiddleInit) & "'"
                strsql &= ",'" & rq(strLastName) & "'"
                strsql &= ",'" & rq(strAddress1) & "'"
                strsql &= ",'" & rq(strAddress2) & "'"
                strsql &= ",'" & rq(strCity) & "'"
                strsql &= ",'" & rq(strState) & "'"
                strsql &= ",'" & rq(strZipCode) & "'"
                strsql &= ",'" & rq(strHomePhone) & "'"
                strsql &= ",'" & rq(strWorkPhone) & "'"
                strsql &= ",'" & rq(strSSN) & "'"
                strsql &= ",'" & rq(strIDNo) & "'"
                strsql &= ",'" & rq(strIDType) & "'"
                ' The stored date text is converted according to the helper's database type before
                ' it is quoted, so its form in the SQL depends on which database is in use.
                strsql &= ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, dtDOB) & "'"
                strsql &= "," & intSex & ""
                strsql &= "," & intCustomerType & ""
                strsql &= "," & bDummyMode & ""
                strsql &= ",'" & rq(strIssuedBy) & "'"
                strsql &= ", '" & rq(strFeeTable) & "'"
                strsql &= ",'" & rq(DLExpireDate) & "'"
                ' Example: bOFACVerified = True gives CInt(True) = -1, and Math.Abs turns that
                ' into 1. False gives 0.
                strsql &= "," & Math.Abs(CInt(bOFACVerified)) & ""
                strsql &= ",'" & rq(PicturePath) & "'"
                strsql &= ",'" & rq(AdditionalImage1Path) & "'"
                strsql &= ",'" & rq(AdditionalImage2Path) & "'"
                strsql &= ",'" & rq(DefaultConductor) & "'"
                strsql &= ",'" & rq(DefaultCheckType) & "'"
                strsql &= ",'" & rq(RFID) & "'"
                ' Example: a MaxDailyLimit of 1500.5 becomes "1500.5" under the invariant culture.
                ' A comma-decimal culture would produce "1500,5", which would add an extra value
                ' to the comma-separated list.
                strsql &= "," & MaxDailyLimit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= "," & Credit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",'" & rq(AccountNumber) & "'"
                strsql &= ",'" & rq(CellPhone) & "'"
                strsql &= ",'" & rq(Email) & "'"
                strsql &= ",'" & rq(Notes) & "'"
                ' The enum is concatenated as its number, so Own is written as 1, Rent as 2, and
                ' an unset value as 0.
                strsql &= "," & HomeOwnership & ""
                strsql &= ",'" & rq(HomePayment) & "'"
                strsql &= ",'" & rq(HomeLength) & "'"
                strsql &= ")"
            Else
                strsql &= " VALUES('" & rq(strNewUID) & "'"
                strsql &= ",'" & rq(strCompanyID) & "'"
                strsql &= ",'" & rq(strBankID) & "'"
                strsql &= ",'" & rq(strFirstName) & "'"
                strsql &= ",'" & rq(strMiddleInit) & "'"
                strsql &= ",'" & rq(strLastName) & "'"
                strsql &= ",'" & rq(strAddress1) & "'"
                strsql &= ",'" & rq(strAddress2) & "'"
                strsql &= ",'" & rq(strCity) & "'"
                strsql &= ",'" & rq(strState) & "'"
                strsql &= ",'" & rq(strZipCode) & "'"
                strsql &= ",'" & rq(strHomePhone) & "'"
                strsql &= ",'" & rq(strWorkPhone) & "'"
                strsql &= ",'" & rq(strSSN) & "'"
                strsql &= ",'" & rq(strIDNo) & "'"
                strsql &= ",'" & rq(strIDType) & "'"
                ' NULL is written for DOB because dtDOB is empty. This happens when DOB was never
                ' set or was set to text that IsDate rejected.
                strsql &= ",NULL"
                strsql &= "," & intSex & ""
                strsql &= "," & intCustomerType & ""
                strsql &= "," & bDummyMode & ""
                strsql &= ",'" & rq(strIssuedBy) & "'"
                strsql &= ",'" & rq(strFeeTable) & "'"
                strsql &= ",'" & rq(DLExpireDate) & "'"
                strsql &= "," & Math.Abs(CInt(bOFACVerified)) & ""
                strsql &= ",'" & rq(PicturePath) & "'"
                strsql &= ",'" & rq(AdditionalImage1Path) & "'"
                strsql &= ",'" & rq(AdditionalImage2Path) & "'"
                strsql &= ",'" & rq(DefaultConductor) & "'"
                strsql &= ",'" & rq(DefaultCheckType) & "'"
                strsql &= ",'" & rq(RFID) & "'"
                strsql &= "," & MaxDailyLimit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= "," & Credit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",'" & rq(AccountNumber) & "'"
                strsql &= ",'" & rq(CellPhone) & "'"
                strsql &= ",'" & rq(Email) & "'"
                strsql &= ",'" & rq(Notes) & "'"
                strsql &= "," & HomeOwnership & ""
                strsql &= ",'" & rq(HomePayment) & "'"
                strsql &= ",'" & rq(HomeLength) & "'"
                strsql &= ")"
            End If
            ' ExecuteNonQuery reports failure as False rather than throwing, so the helper's last
            ' recorded error is turned into an exception here.
            bResult = data.ExecuteNonQuery(data.GetConnectionString(), strsql)
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
            ' The UID is assigned only after the insert succeeds. If the insert fails, the object
            ' keeps its previous UID and no later step runs.
            strUID = strNewUID
            ' The images are written in separate UPDATE statements keyed by the UID just assigned,
            ' so they must come after the insert. If one of them fails, the row already exists and
            ' the exception still reaches the caller.
            AddPicture()
            AddImage()
            AddImage2()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every scalar column of the row whose CustomerID equals strUID, then rewrites any
    ''' non-empty image arrays. Active, DummyMode and LastUsed are not in the SET list, so the
    ''' stored values of those columns are left unchanged.
    ''' </summary>
    Public Sub Update()
        Try
            Dim bResult As Boolean
            Dim strsql As String
            strsql = ""
            ' Same DOB split as AddNew: a converted date when dtDOB is non-empty, and DOB = NULL
            ' otherwise. Both SET lists must be changed together.
            If dtDOB <> "" Then
                strsql = "UPDATE Customers SET CompanyID = '" & rq(strCompanyID) & "'"
                strsql &= ",BankID = '" & rq(strBankID) & "'"
                strsql &= ",CustomerFirst = '" & rq(strFirstName) & "'"
                strsql &= ",CustomerMI = '" & rq(strMiddleInit) & "'"
                strsql &= ",CustomerLast = '" & rq(strLastName) & "'"
                strsql &= ",CustomerAddress1 = '" & rq(strAddress1) & "'"
                strsql &= ",CustomerAddress2 = '" & rq(strAddress2) & "'"
                strsql &= ",CustomerCity = '" & rq(strCity) & "'"
                strsql &= ",CustomerState = '" & rq(strState) & "'"
                strsql &= ",CustomerZipCode = '" & rq(strZipCode) & "'"
                strsql &= ",CustomerPhone = '" & rq(strHomePhone) & "'"
                strsql &= ",CustomerWork = '" & rq(strWorkPhone) & "'"
                strsql &= ",IDNo = '" & rq(strIDNo) & "'"
                strsql &= ",SSN = '" & rq(strSSN) & "'"
                strsql &= ",IDType = '" & rq(strIDType) & "'"
                strsql &= ",DOB = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, dtDOB) & "'"
                strsql &= ",Sex = " & intSex & ""
                strsql &= ",CustomerType = " & intCustomerType & ""
                strsql &= ",IssuedBy = '" & rq(strIssuedBy) & "'"
                strsql &= ",FeeTable = '" & rq(strFeeTable) & "'"
                strsql &= ",DLExpireDate = '" & dtDLExp & "'"
                strsql &= ",OFACVerified = " & Math.Abs(CInt(bOFACVerified)) & ""
                strsql &= ",PicturePath = '" & rq(PicturePath) & "'"
                strsql &= ",AddImage1Path = '" & rq(AdditionalImage1Path) & "'"
                strsql &= ",AddImage2Path = '" & rq(AdditionalImage2Path) & "'"
                strsql &= ",DefaultConductor = '" & rq(DefaultConductor) & "'"
                strsql &= ",DefaultCheckType = '" & rq(DefaultCheckType) & "'"
                strsql &= ",RFID = '" & rq(RFID) & "'"
                strsql &= ",MaxDailyLimit = " & MaxDailyLimit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",Credit = " & Credit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",AccountNumber = '" & rq(AccountNumber) & "'"
                strsql &= ",CustomerCell = '" & rq(CellPhone) & "'"
                strsql &= ",CustomerEmail = '" & rq(Email) & "'"
                strsql &= ",Notes = '" & rq(Notes) & "'"
                strsql &= ",HomeOwnership = " & HomeOwnership & ""
                strsql &= ",HomePayment = '" & rq(HomePayment) & "'"
                strsql &= ",HomeLength = '" & rq(HomeLength) & "'"
                ' strUID must come from AddNew or a loader for this WHERE clause to match the
                ' intended row.
                strsql &= " WHERE CustomerID = '" & rq(strUID) & "'"
            Else
                strsql = "UPDATE Customers SET CompanyID = '" & rq(strCompanyID) & "'"
                strsql &= ",BankID = '" & rq(strBankID) & "'"
                strsql &= ",CustomerFirst = '" & rq(strFirstName) & "'"
                strsql &= ",CustomerMI = '" & rq(strMiddleInit) & "'"
                strsql &= ",CustomerLast = '" & rq(strLastName) & "'"
                strsql &= ",CustomerAddress1 = '" & rq(strAddress1) & "'"
                strsql &= ",CustomerAddress2 = '" & rq(strAddress2) & "'"
                strsql &= ",CustomerCity = '" & rq(strCity) & "'"
                strsql &= ",CustomerState = '" & rq(strState) & "'"
                strsql &= ",CustomerZipCode = '" & rq(strZipCode) & "'"
                strsql &= ",CustomerPhone = '" & rq(strHomePhone) & "'"
                strsql &= ",CustomerWork = '" & rq(strWorkPhone) & "'"
                strsql &= ",IDNo = '" & rq(strIDNo) & "'"
                strsql &= ",SSN = '" & rq(strSSN) & "'"
                strsql &= ",IDType = '" & rq(strIDType) & "'"
                strsql &= ",DOB = NULL"
                strsql &= ",Sex = " & intSex & ""
                strsql &= ",CustomerType = " & intCustomerType & ""
                strsql &= ",IssuedBy = '" & rq(strIssuedBy) & "'"
                strsql &= ",FeeTable = '" & rq(strFeeTable) & "'"
                strsql &= ",DLExpireDate = '" & dtDLExp & "'"
                strsql &= ",OFACVerified = " & Math.Abs(CInt(bOFACVerified)) & ""
                strsql &= ",PicturePath = '" & rq(PicturePath) & "'"
                strsql &= ",AddImage1Path = '" & rq(AdditionalImage1Path) & "'"
                strsql &= ",AddImage2Path = '" & rq(AdditionalImage2Path) & "'"
                strsql &= ",DefaultConductor = '" & rq(DefaultConductor) & "'"
                strsql &= ",DefaultCheckType = '" & rq(DefaultCheckType) & "'"
                strsql &= ",RFID = '" & rq(RFID) & "'"
                strsql &= ",MaxDailyLimit = " & MaxDailyLimit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",Credit = " & Credit.ToString(CultureInfo.InvariantCulture) & ""
                strsql &= ",AccountNumber = '" & rq(AccountNumber) & "'"
                strsql &= ",CustomerCell = '" & rq(CellPhone) & "'"
                strsql &= ",CustomerEmail = '" & rq(Email) & "'"
                strsql &= ",Notes = '" & rq(Notes) & "'"
                strsql &= ",HomeOwnership = " & HomeOwnership & ""
                strsql &= ",HomePayment = '" & rq(HomePayment) & "'"
                strsql &= ",HomeLength = '" & rq(HomeLength) & "'"
                strsql &= " WHERE CustomerID = '" & rq(strUID) & "'"
            End If
            bResult = data.ExecuteNonQuery(data.GetConnectionString(), strsql)
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
            ' Only arrays that are non-Nothing and non-empty are written. An object from
            ' GetCustomerNoImages therefore leaves the stored images untouched.
            AddPicture()
            AddImage()
            AddImage2()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function Find() As Customer()
        ' The overload chain fills in the defaults step by step: no ordering, Ascending, active
        ' customers only, and at most 100 rows.
        Return Find("")
    End Function

    Public Function Find(ByVal OrderBy As String) As Customer()
        Return Find(OrderBy, Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Customer()
        Return Find(OrderBy, Direction, False)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As Customer()
        Return Find(OrderBy, Direction, IncludeInactive, 100)
    End Function

    Public Function Find(ByVal TopN As Integer) As Customer()
        ' Unordered, active-only search limited to TopN rows. Passing 0 lifts the limit, as
        ' handled in the full overload.
        Return Find("", Direction.Ascending, False, TopN)
    End Function

    ''' <summary>
    ''' Searches Customers using this instance's own field values as criteria. It reads only the
    ''' CustomerID column from the matching rows, then loads each match in full with GetCustomer.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As Customer()
        Try
            Dim ds As DataSet
            ' Zero means "no limit" and is replaced by 1000000000, because the TOP clause below
            ' always needs a number.
            If TopN = 0 Then TopN = 1000000000
            Dim ColCustomers() As Customer = New Customer(-1) {}
            Dim strsql = ""

            ' Each criterion fragment comes from Main.BuildSQLStatement for one column and one
            ' field of this instance, and the fragments are joined in the order written. IDNo, SSN
            ' and RFID pass an extra True argument.
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "AccountNumber", AccountNumber, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerFirst", strFirstName, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerMI", strMiddleInit, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerLast", strLastName, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress1", strAddress1, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress2", strAddress2, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCity", strCity, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerState", strState, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerZipCode", strZipCode, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerPhone", strHomePhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerWork", strWorkPhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCell", CellPhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDType", strIDType, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "SSN", strSSN, Main.DataType.oString, True)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IssuedBy", strIssuedBy, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DLExpireDate", DLExpireDate, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultConductor", DefaultConductor, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultCheckType", DefaultCheckType, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "RFID", RFID, Main.DataType.oString, True)
            ' Unless inactive rows are wanted, a criterion on Active = 1 is added, so soft-deleted
            ' customers are left out.
            If Not IncludeInactive Then
                strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
            End If

            ' The WHERE keyword is added only when there is criteria text. Otherwise the statement
            ' selects from the whole table.
            If strsql <> "" Then
                strsql = "SELECT TOP " & TopN & " * FROM Customers WHERE " & strsql
            Else
                strsql = "SELECT TOP " & TopN & " * FROM Customers " & strsql
            End If

            ' Cuts the statement one character before the last "AND", removing the trailing
            ' connector and the space before it. Example: "… WHERE Active = 1 AND " becomes "…
            ' WHERE Active = 1". In Find the cut runs after the SELECT prefix has been added.
            If strsql.IndexOf("AND") <> -1 Then
                strsql = strsql.Substring(0, strsql.LastIndexOf("AND") - 1)
            End If
            ' OrderByColumns checks every listed column against the table schema before anything
            ' is concatenated into the statement. With several columns, the direction keyword
            ' applies only to the last one in the list.
            If OrderBy <> "" Then
                OrderBy = OrderByColumns(OrderBy)
                Select Case Direction
                    Case Direction.Ascending
                        strsql &= " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strsql &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If


            ds = data.ExecuteDataset(data.GetConnectionString(), strsql)

            ' With zero rows the array is re-dimensioned to -1 and comes back empty, never
            ' Nothing.
            ReDim ColCustomers(ds.Tables(0).Rows.Count - 1)
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ColCustomers(i) = New Customer(data)
                ' Each match costs one more query through GetCustomer, plus its notes query. A row
                ' deleted between the two queries makes GetCustomer return Nothing, leaving a
                ' Nothing element in the array.
                ColCustomers(i) = GetCustomer(ds.Tables(0).Rows(i).Item("CustomerID"))
            Next

            Return ColCustomers
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FindWithPaging() As Customer()
        ' The overload chain's defaults are no explicit ordering (CustomerLast is used),
        ' Ascending, active customers only, page 1, and 100 records per page.
        Return FindWithPaging("")
    End Function

    Public Function FindWithPaging(ByVal OrderBy As String) As Customer()
        Return FindWithPaging(OrderBy, Direction.Ascending)
    End Function

    Public Function FindWithPaging(ByVal OrderBy As String, ByVal Direction As Direction) As Customer()
        Return FindWithPaging(OrderBy, Direction, False)
    End Function

    Public Function FindWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As Customer()
        Return FindWithPaging(OrderBy, Direction, IncludeInactive, 1)
    End Function

    Public Function FindWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal PageNumber As Integer) As Customer()
        Return FindWithPaging(OrderBy, Direction, IncludeInactive, PageNumber, 100)
    End Function

    ''' <summary>
    ''' Same criteria as Find, but returns one page of a ROW_NUMBER ordering instead of using TOP.
    ''' Each match is then loaded with GetCustomer.
    ''' </summary>
    Public Function FindWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal PageNumber As Integer, ByVal RecordsPerPage As Integer) As Customer()
        Try
            Dim ColCustomers() As Customer = New Customer(-1) {}
            Dim strsql = ""
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "AccountNumber", AccountNumber, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerFirst", strFirstName, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerMI", strMiddleInit, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerLast", strLastName, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress1", strAddress1, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress2", strAddress2, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCity", strCity, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerState", strState, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerZipCode", strZipCode, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerPhone", strHomePhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerWork", strWorkPhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCell", CellPhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDType", strIDType, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "SSN", strSSN, Main.DataType.oString, True)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IssuedBy", strIssuedBy, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DLExpireDate", DLExpireDate, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultConductor", DefaultConductor, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultCheckType", DefaultCheckType, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "RFID", RFID, Main.DataType.oString, True)
            If Not IncludeInactive Then
                strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
            End If
            ' Here the trailing AND is removed before the SELECT wrapper is added, so only the
            ' criteria text is cut.
            If strsql.IndexOf("AND") <> -1 Then
                strsql = strsql.Substring(0, strsql.LastIndexOf("AND") - 1)
            End If
            ' strDirection stays " ASC" whenever OrderBy is empty, so the CustomerLast default
            ' always sorts ascending.
            Dim strDirection As String = " ASC"
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        strDirection = " ASC"
                    Case Direction.Descending
                        strDirection = " DESC"
                End Select
            Else
                ' The default column also goes through OrderByColumns, so a Customers table
                ' without a CustomerLast column makes every unordered paging call throw.
                OrderBy = "CustomerLast"
            End If
            OrderBy = OrderByColumns(OrderBy)
            ' Example: PageNumber 3 with 100 per page gives PreviousRecords = 200 and NextRecords
            ' = 301. The strict comparisons then select rows 201 to 300.
            Dim PreviousRecords As Integer = ((PageNumber - 1) * RecordsPerPage)
            Dim NextRecords As Integer = ((PageNumber * RecordsPerPage) + 1)
            If strsql <> "" Then
                ' ROW_NUMBER numbers the filtered rows in the requested order inside a derived
                ' table, and the outer query keeps only the rows whose number falls strictly
                ' between the two bounds.
                strsql = "SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY " & OrderBy & strDirection & ") AS Row, Customers.* FROM Customers WHERE " & strsql & ") AS ResultsWithRowNumbers WHERE(Row > " & PreviousRecords & " AND Row < " & NextRecords & ")"
            Else
                strsql = "SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY " & OrderBy & strDirection & ") AS Row, Customers.* FROM Customers) AS ResultsWithRowNumbers WHERE(Row > " & PreviousRecords & " AND Row < " & NextRecords & ")"
            End If
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), strsql)
            ReDim ColCustomers(ds.Tables(0).Rows.Count - 1)
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ColCustomers(i) = New Customer(data)
                ColCustomers(i) = GetCustomer(ds.Tables(0).Rows(i).Item("CustomerID"))
                ' RowNumber counts within the page, so the first customer on page 3 gets 1, not
                ' 201.
                ColCustomers(i).RowNumber = i + 1
            Next
            Return ColCustomers
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FindNoImages() As Customer()
        ' Same default chain as Find, with a 100-row limit, but each match is loaded without image
        ' bytes.
        Return FindNoImages("")
    End Function

    Public Function FindNoImages(ByVal OrderBy As String) As Customer()
        Return FindNoImages(OrderBy, Direction.Ascending)
    End Function

    Public Function FindNoImages(ByVal OrderBy As String, ByVal Direction As Direction) As Customer()
        Return FindNoImages(OrderBy, Direction, False)
    End Function

    Public Function FindNoImages(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As Customer()
        Return FindNoImages(OrderBy, Direction, IncludeInactive, 100)
    End Function

    Public Function FindNoImages(ByVal TopN As Integer) As Customer()
        Return FindNoImages("", Direction.Ascending, False, TopN)
    End Function

    ''' <summary>
    ''' Same as Find, except the first query selects a fixed column list and each match is loaded
    ''' through GetCustomerNoImages, so image bytes are never fetched.
    ''' </summary>
    Public Function FindNoImages(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As Customer()
        Try
            Dim ds As DataSet
            If TopN = 0 Then TopN = 1000000000
            Dim ColCustomers() As Customer = New Customer(-1) {}
            ' Only CustomerID is read from this result set. The narrower list only keeps the first
            ' query from carrying the image columns.
            Dim strFields = "AccountNumber, CustomerCell, CustomerID,CompanyID,BankID,CustomerFirst,CustomerMI,CustomerLast,CustomerAddress1,CustomerAddress2,CustomerCity,CustomerState,CustomerZipCode,CustomerPhone,CustomerWork,IDNo,IDType,DOB,SSN,Active,CustomerType,DummyMode,Sex,IssuedBy,FeeTable,DLExpireDate,OFACVerified,DefaultConductor,DefaultCheckType,RFID,LastUsed,MaxDailyLimit,Credit"
            Dim strsql = ""

            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "AccountNumber", AccountNumber, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerFirst", strFirstName, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerMI", strMiddleInit, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerLast", strLastName, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress1", strAddress1, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress2", strAddress2, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCity", strCity, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerState", strState, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerZipCode", strZipCode, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerPhone", strHomePhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerWork", strWorkPhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCell", CellPhone, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDType", strIDType, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "SSN", strSSN, Main.DataType.oString, True)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IssuedBy", strIssuedBy, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DLExpireDate", DLExpireDate, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultConductor", DefaultConductor, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultCheckType", DefaultCheckType, Main.DataType.oString)
            strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "RFID", RFID, Main.DataType.oString, True)
            If Not IncludeInactive Then
                strsql &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
            End If

            If strsql <> "" Then
                strsql = "SELECT TOP " & TopN & " " & strFields & " FROM Customers WHERE " & strsql
            Else
                strsql = "SELECT TOP " & TopN & " " & strFields & " FROM Customers " & strsql
            End If

            If strsql.IndexOf("AND") <> -1 Then
                strsql = strsql.Substring(0, strsql.LastIndexOf("AND") - 1)
            End If
            If OrderBy <> "" Then
                OrderBy = OrderByColumns(OrderBy)
                Select Case Direction
                    Case Direction.Ascending
                        strsql &= " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strsql &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If


            ds = data.ExecuteDataset(data.GetConnectionString(), strsql)

            ReDim ColCustomers(ds.Tables(0).Rows.Count - 1)
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ColCustomers(i) = New Customer(data)
                ' The per-row load leaves binPicArray, binImgArray1 and binImgArray2 as Nothing,
                ' which is what a later Update relies on to leave the stored images alone.
                ColCustomers(i) = GetCustomerNoImages(ds.Tables(0).Rows(i).Item("CustomerID"))
            Next

            Return ColCustomers
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FindNoImagesWithPaging() As Customer()
        ' Same defaults as FindWithPaging: page 1, 100 records per page, with CustomerLast
        ' ordering when none is given.
        Return FindNoImagesWithPaging("")
    End Function

    Public Function FindNoImagesWithPaging(ByVal OrderBy As String) As Customer()
        Return FindNoImagesWithPaging(OrderBy, Direction.Ascending)
    End Function

    Public Function FindNoImagesWithPaging(ByVal OrderBy As String, ByVal Direction As Direction) As Customer()
        Return FindNoImagesWithPaging(OrderBy, Direction, False)
    End Function

    Public Function FindNoImagesWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As Customer()
        Return FindNoImagesWithPaging(OrderBy, Direction, IncludeInactive, 1)
    End Function

    Public Function FindNoImagesWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal PageNumber As Integer) As Customer()
        Return FindNoImagesWithPaging(OrderBy, Direction, IncludeInactive, PageNumber, 100)
    End Function

    Public Function FindNoImagesWithPaging(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal PageNumber As Integer, ByVal RecordsPerPage As Integer) As Customer()
        Try
            Dim ColCustomers() As Customer = New Customer(-1) {}
            ' Row is produced by the inner ROW_NUMBER query and is listed first. The remaining
            ' names must exist in Customers, or the query fails.
            Dim strFields = "Row, AccountNumber, CustomerCell, CustomerID,CompanyID,BankID,CustomerFirst,CustomerMI,CustomerLast,CustomerAddress1,CustomerAddress2,CustomerCity,CustomerState,CustomerZipCode,CustomerPhone,CustomerWork,IDNo,IDType,DOB,SSN,Active,CustomerType,DummyMode,Sex,IssuedBy,FeeTable,DLExpireDate,OFACVerified,DefaultConductor,DefaultCheckType,RFID,LastUsed,MaxDailyLimit,Credit"
            Dim strsql = ""
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "AccountNumber", AccountNumber, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerFirst", strFirstName, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerMI", strMiddleInit, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerLast", strLastName, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress1", strAddress1, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerAddress2", strAddress2, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCity", strCity, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerState", strState, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerZipCode", strZipCode, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerPhone", strHomePhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerWork", strWorkPhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerCell", CellPhone, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDType", strIDType, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "SSN", strSSN, Main.DataType.oString, True)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IssuedBy", strIssuedBy, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DLExpireDate", DLExpireDate, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultConductor", DefaultConductor, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "DefaultCheckType", DefaultCheckType, Main.DataType.oString)
            strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "RFID", RFID, Main.DataType.oString, True)
            If Not IncludeInactive Then
                strsql += Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
            End If
            If strsql.IndexOf("AND") <> -1 Then
                strsql = strsql.Substring(0, strsql.LastIndexOf("AND") - 1)
            End If
            Dim strDirection As String = " ASC"
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        strDirection = " ASC"
                    Case Direction.Descending
                        strDirection = " DESC"
                End Select
            Else
                OrderBy = "CustomerLast"
            End If
            OrderBy = OrderByColumns(OrderBy)
            ' Example: PageNumber 1 with 25 per page gives bounds 0 and 26, which select rows 1 to
            ' 25. PageNumber 0 gives -25 and 1, which select no rows, because numbering starts at
            ' 1.
            Dim PreviousRecords As Integer = ((PageNumber - 1) * RecordsPerPage)
            Dim NextRecords As Integer = ((PageNumber * RecordsPerPage) + 1)
            If strsql <> "" Then
                strsql = "SELECT " & strFields & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY " & OrderBy & strDirection & ") AS Row, Customers.* FROM Customers WHERE " & strsql & ") AS ResultsWithRowNumbers WHERE(Row > " & PreviousRecords & " AND Row < " & NextRecords & ")"
            Else
                strsql = "SELECT " & strFields & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY " & OrderBy & strDirection & ") AS Row, Customers.* FROM Customers) AS ResultsWithRowNumbers WHERE(Row > " & PreviousRecords & " AND Row < " & NextRecords & ")"
            End If
            Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), strsql)
            ReDim ColCustomers(ds.Tables(0).Rows.Count - 1)
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ColCustomers(i) = New Customer(data)
                ColCustomers(i) = GetCustomerNoImages(ds.Tables(0).Rows(i).Item("CustomerID"))
                ColCustomers(i).RowNumber = i + 1
            Next
            Return ColCustomers
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The parameter shadows the strUID field, so the query uses the argument. The returned object
    ''' is a new Customer that shares this instance's helper, and this instance itself is not
    ''' changed.
    ''' </summary>
    Public Function GetCustomer(ByVal strUID As String) As Customer
        Dim objNotes As CustomerNotes
        Dim colCustomerNotes As CustomerNotes()
        Try
            Dim ds As DataSet
            Dim objCustomer As Customer
            Dim strsql As String

            objCustomer = New Customer(data)
            ' TOP 1 guards against duplicate CustomerID values by taking a single row.
            strsql = "SELECT TOP 1 * FROM Customers WHERE CustomerID = '" & rq(strUID) & "'"

            ds = data.ExecuteDataset(data.GetConnectionString(), strsql)

            ' An unknown ID returns Nothing rather than throwing, so callers must check the
            ' result.
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
                Exit Function
            End If

            ' Columns read with ToString turn a database NULL into "", which makes them safe for
            ' nullable text columns.
            objCustomer.AccountNumber = ds.Tables(0).Rows(0).Item("AccountNumber").ToString
            objCustomer.strUID = ds.Tables(0).Rows(0).Item("CustomerID").ToString
            objCustomer.BankID = ds.Tables(0).Rows(0).Item("BankID").ToString
            objCustomer.CompanyID = ds.Tables(0).Rows(0).Item("CompanyID").ToString
            objCustomer.FirstName = ds.Tables(0).Rows(0).Item("CustomerFirst").ToString
            objCustomer.MiddleInitial = ds.Tables(0).Rows(0).Item("CustomerMI").ToString
            objCustomer.LastName = ds.Tables(0).Rows(0).Item("CustomerLast").ToString
            objCustomer.Address1 = ds.Tables(0).Rows(0).Item("CustomerAddress1").ToString
            objCustomer.Address2 = ds.Tables(0).Rows(0).Item("CustomerAddress2").ToString
            objCustomer.City = ds.Tables(0).Rows(0).Item("CustomerCity").ToString
            objCustomer.State = ds.Tables(0).Rows(0).Item("CustomerState").ToString
            objCustomer.ZipCode = ds.Tables(0).Rows(0).Item("CustomerZipCode").ToString
            objCustomer.HomePhone = ds.Tables(0).Rows(0).Item("CustomerPhone").ToString
            objCustomer.WorkPhone = ds.Tables(0).Rows(0).Item("CustomerWork").ToString
            objCustomer.CellPhone = ds.Tables(0).Rows(0).Item("CustomerCell").ToString
            objCustomer.Email = ds.Tables(0).Rows(0).Item("CustomerEmail").ToString
            ' Columns assigned without ToString, from here down, rely on implicit conversion from
            ' Object. A DBNull in any of them raises an InvalidCastException, which is rethrown to
            ' the caller.
            objCustomer.IDNumber = ds.Tables(0).Rows(0).Item("IDNo")
            objCustomer.IDType = ds.Tables(0).Rows(0).Item("IDType")
            objCustomer.IssuedBy = ds.Tables(0).Rows(0).Item("IssuedBy")
            ' A NULL DOB is skipped, so dtDOB stays Nothing and a later save writes NULL again. A
            ' non-null value is converted to text and then passes through the setter's IsDate
            ' check.
            If Not IsDBNull(ds.Tables(0).Rows(0).Item("DOB")) Then
                objCustomer.DOB = ds.Tables(0).Rows(0).Item("DOB")
            End If
            ' Assigning through the property applies the IsDate check again, so stored text that
            ' IsDate rejects loads as "".
            objCustomer.DLExpireDate = ds.Tables(0).Rows(0).Item("DLExpireDate")
            objCustomer.Sex = ds.Tables(0).Rows(0).Item("Sex")
            objCustomer.SSN = ds.Tables(0).Rows(0).Item("SSN")
            objCustomer.FeeTable = ds.Tables(0).Rows(0).Item("FeeTable")
            objCustomer.Notes = ds.Tables(0).Rows(0).Item("Notes")
            objCustomer.HomeOwnership = ds.Tables(0).Rows(0).Item("HomeOwnership")
            objCustomer.HomePayment = ds.Tables(0).Rows(0).Item("HomePayment")
            objCustomer.HomeLength = ds.Tables(0).Rows(0).Item("HomeLength")
            ' The image bytes are stored exactly as read, without JPEG re-encoding, and are
            ' decoded only when Picture, AdditionalImage1 or AdditionalImage2 is read.
            objCustomer.binPicArray = ds.Tables(0).Rows(0).Item("Picture")
            objCustomer.binImgArray1 = ds.Tables(0).Rows(0).Item("AddImage1")
            objCustomer.binImgArray2 = ds.Tables(0).Rows(0).Item("AddImage2")
            objCustomer.CustomerType = ds.Tables(0).Rows(0).Item("CustomerType")
            ' Convert.ToBoolean maps a numeric 0 to False and any other number to True, which
            ' matches the 1/0 that AddNew and Update write.
            objCustomer.bOFACVerified = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("OFACVerified"))
            ' bActive and dtLastUsed have no setters, so they are written straight into the new
            ' object's private fields.
            objCustomer.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))
            objCustomer.PicturePath = ds.Tables(0).Rows(0).Item("PicturePath")
            objCustomer.AdditionalImage1Path = ds.Tables(0).Rows(0).Item("AddImage1Path")
            objCustomer.AdditionalImage2Path = ds.Tables(0).Rows(0).Item("AddImage2Path")
            objCustomer.DefaultConductor = ds.Tables(0).Rows(0).Item("DefaultConductor")
            objCustomer.DefaultCheckType = ds.Tables(0).Rows(0).Item("DefaultCheckType")
            objCustomer.RFID = ds.Tables(0).Rows(0).Item("RFID")
            objCustomer.MaxDailyLimit = ds.Tables(0).Rows(0).Item("MaxDailyLimit")
            objCustomer.Credit = ds.Tables(0).Rows(0).Item("Credit")
            objCustomer.dtLastUsed = ds.Tables(0).Rows(0).Item("LastUsed")

            objNotes = New CustomerNotes(data)
            colCustomerNotes = Nothing

            ' The notes are fetched in a separate query using the UID assigned just above.
            objCustomer.CustomerNotes = objNotes.GetCustomerNotes(objCustomer.UID)

            Return objCustomer
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Loads the same data as GetCustomer but leaves out the three image columns. The image byte
    ''' arrays therefore stay Nothing. Calling Update on such an object leaves the stored image
    ''' bytes as they are, because AddPicture, AddImage and AddImage2 skip Nothing.
    ''' </summary>
    Public Function GetCustomerNoImages(ByVal strUID As String) As Customer
        Dim objNotes As CustomerNotes
        Dim colCustomerNotes As CustomerNotes()
        Try
            Dim ds As DataSet
            Dim objCustomer As Customer
            ' Every column read below must appear in this list, or Item throws for the missing
            ' column. The list leaves out only Picture, AddImage1 and AddImage2.
            Dim strFields = "HomeLength, HomeOwnership, HomePayment, AccountNumber, CustomerCell, CustomerEmail, Notes, CustomerID,CompanyID,BankID,CustomerFirst,CustomerMI,CustomerLast,CustomerAddress1,CustomerAddress2,CustomerCity,CustomerState,CustomerZipCode,CustomerPhone,CustomerWork,IDNo,IDType,DOB,SSN,Active,CustomerType,DummyMode,Sex,IssuedBy,FeeTable,DLExpireDate,OFACVerified,DefaultConductor,DefaultCheckType,RFID,MaxDailyLimit,LastUsed,Credit,PicturePath,AddImage1Path,AddImage2Path"
            Dim strsql As String

            objCustomer = New Customer(data)
            strsql = "SELECT TOP 1 " & strFields & " FROM Customers WHERE CustomerID = '" & rq(strUID) & "'"

            ds = data.ExecuteDataset(data.GetConnectionString(), strsql)

            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
                Exit Function
            End If

            objCustomer.AccountNumber = ds.Tables(0).Rows(0).Item("AccountNumber").ToString
            objCustomer.strUID = ds.Tables(0).Rows(0).Item("CustomerID").ToString
            objCustomer.BankID = ds.Tables(0).Rows(0).Item("BankID").ToString
            objCustomer.CompanyID = ds.Tables(0).Rows(0).Item("CompanyID").ToString
            objCustomer.FirstName = ds.Tables(0).Rows(0).Item("CustomerFirst").ToString
            objCustomer.MiddleInitial = ds.Tables(0).Rows(0).Item("CustomerMI").ToString
            objCustomer.LastName = ds.Tables(0).Rows(0).Item("CustomerLast").ToString
            objCustomer.Address1 = ds.Tables(0).Rows(0).Item("CustomerAddress1").ToString
            objCustomer.Address2 = ds.Tables(0).Rows(0).Item("CustomerAddress2").ToString
            objCustomer.City = ds.Tables(0).Rows(0).Item("CustomerCity").ToString
            objCustomer.State = ds.Tables(0).Rows(0).Item("CustomerState").ToString
            objCustomer.ZipCode = ds.Tables(0).Rows(0).Item("CustomerZipCode").ToString
            objCustomer.HomePhone = ds.Tables(0).Rows(0).Item("CustomerPhone").ToString
            objCustomer.WorkPhone = ds.Tables(0).Rows(0).Item("CustomerWork").ToString
            objCustomer.CellPhone = ds.Tables(0).Rows(0).Item("CustomerCell").ToString
            objCustomer.Email = ds.Tables(0).Rows(0).Item("CustomerEmail").ToString
            objCustomer.IDNumber = ds.Tables(0).Rows(0).Item("IDNo")
            objCustomer.IDType = ds.Tables(0).Rows(0).Item("IDType")
            objCustomer.IssuedBy = ds.Tables(0).Rows(0).Item("IssuedBy")
            If Not IsDBNull(ds.Tables(0).Rows(0).Item("DOB")) Then
                objCustomer.DOB = ds.Tables(0).Rows(0).Item("DOB")
            End If
            objCustomer.DLExpireDate = ds.Tables(0).Rows(0).Item("DLExpireDate")
            objCustomer.Sex = ds.Tables(0).Rows(0).Item("Sex")
            objCustomer.SSN = ds.Tables(0).Rows(0).Item("SSN")
            objCustomer.FeeTable = ds.Tables(0).Rows(0).Item("FeeTable")
            objCustomer.Notes = ds.Tables(0).Rows(0).Item("Notes")
            objCustomer.HomeOwnership = ds.Tables(0).Rows(0).Item("HomeOwnership")
            objCustomer.HomePayment = ds.Tables(0).Rows(0).Item("HomePayment")
            objCustomer.HomeLength = ds.Tables(0).Rows(0).Item("HomeLength")
            objCustomer.CustomerType = ds.Tables(0).Rows(0).Item("CustomerType")
            objCustomer.bOFACVerified = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("OFACVerified"))
            objCustomer.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))
            objCustomer.PicturePath = ds.Tables(0).Rows(0).Item("PicturePath")
            objCustomer.AdditionalImage1Path = ds.Tables(0).Rows(0).Item("AddImage1Path")
            objCustomer.AdditionalImage2Path = ds.Tables(0).Rows(0).Item("AddImage2Path")
            objCustomer.DefaultConductor = ds.Tables(0).Rows(0).Item("DefaultConductor")
            objCustomer.DefaultCheckType = ds.Tables(0).Rows(0).Item("DefaultCheckType")
            objCustomer.RFID = ds.Tables(0).Rows(0).Item("RFID")
            objCustomer.MaxDailyLimit = ds.Tables(0).Rows(0).Item("MaxDailyLimit")
            objCustomer.Credit = ds.Tables(0).Rows(0).Item("Credit")
            objCustomer.dtLastUsed = ds.Tables(0).Rows(0).Item("LastUsed")

            objNotes = New CustomerNotes(data)
            colCustomerNotes = Nothing

            objCustomer.CustomerNotes = objNotes.GetCustomerNotes(objCustomer.UID)

            Return objCustomer
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Sub Delete(ByVal Customer As Customer)
        Try
            ' The default delete is a soft delete that only clears Active.
            Delete(Customer, False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works on the Customer passed in and uses only its UID. This instance supplies just the
    ''' connection. With MakePermanent the row is removed; otherwise Active is set to 0, so the
    ''' default Find calls skip it and UnDelete can restore it.
    ''' </summary>
    Public Sub Delete(ByVal Customer As Customer, ByVal MakePermanent As Boolean)
        Try
            Dim bResult As Boolean
            Dim strsql As String
            strsql = ""
            If MakePermanent Then
                strsql = "DELETE FROM Customers WHERE CustomerID = '" & rq(Customer.UID) & "'"
            Else
                strsql = "UPDATE Customers SET Active = 0 WHERE CustomerID = '" & rq(Customer.UID) & "'"
            End If
            bResult = data.ExecuteNonQuery(data.GetConnectionString(), strsql)
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets Active back to 1 on the row with the given customer's UID. The object passed in keeps
    ''' its old Active value until it is reloaded.
    ''' </summary>
    Public Sub UnDelete(ByVal Customer As Customer)
        Try
            Dim bResult As Boolean
            Dim strSQL As String = ""

            strSQL = "UPDATE Customers SET Active = 1 WHERE CustomerID = '" & rq(Customer.UID) & "'"
            bResult = data.ExecuteNonQuery(data.GetConnectionString(), strSQL)
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The helper is the only state needed before any database call. The other fields keep their
    ''' defaults until set.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        MyBase.New()
        data = DataObject
    End Sub

    Public Function HasBadChecks() As Boolean
        Try
            Dim ds As New DataSet
            Dim strSQL As String
            ' Checks this instance's strUID against Transactions for any row with CurrentStatus =
            ' 5. TOP 1 stops the search at the first match.
            strSQL = "SELECT TOP 1 * FROM Transactions WHERE CustomerID = '" & rq(strUID) & "' AND CurrentStatus = 5"
            ds = data.ExecuteDataset(data.GetConnectionString(), strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub AddPicture()
        Try
            Dim bResult As Boolean

            If Not IsNothing(binPicArray) Then
                If binPicArray.Length > 0 Then
                    bResult = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Customers SET Picture = @PICTURE WHERE CustomerID = '" & rq(Me.UID) & "'", "@PICTURE", binPicArray)
                    If Not bResult Then
                        Throw data.LastDataError.GetException()
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub DeleteCustomerPicture()
        Try
            ' Clears only the database column. binPicArray is left as it is, so a later Update on
            ' the same object writes the old bytes back if the array is still set.
            Dim bResult As Boolean = data.ExecuteNonQuery(data.GetConnectionString(), "UPDATE Customers SET Picture = '' WHERE CustomerID = '" & rq(Me.UID) & "'")
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddPicture, but for binImgArray1 and the AddImage1 column.
    ''' </summary>
    Private Sub AddImage()
        Try
            Dim bResult As Boolean

            If Not IsNothing(binImgArray1) Then
                If binImgArray1.Length > 0 Then
                    bResult = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Customers SET AddImage1 = @PICTURE WHERE CustomerID = '" & rq(Me.UID) & "'", "@PICTURE", binImgArray1)
                    If Not bResult Then
                        Throw data.LastDataError.GetException()
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub DeleteCustomerID()
        Try
            ' Clears the AddImage1 column for this UID. As with DeleteCustomerPicture,
            ' binImgArray1 in memory is not cleared.
            Dim bResult As Boolean = data.ExecuteNonQuery(data.GetConnectionString(), "UPDATE Customers SET AddImage1 = '' WHERE CustomerID = '" & rq(Me.UID) & "'")
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddPicture, but for binImgArray2 and the AddImage2 column.
    ''' </summary>
    Private Sub AddImage2()
        Try
            Dim bResult As Boolean

            If Not IsNothing(binImgArray2) Then
                If binImgArray2.Length > 0 Then
                    bResult = data.ExecuteBinaryInsert(data.GetConnectionString(), "UPDATE Customers SET AddImage2 = @PICTURE WHERE CustomerID = '" & rq(Me.UID) & "'", "@PICTURE", binImgArray2)
                    If Not bResult Then
                        Throw data.LastDataError.GetException()
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub DeleteFingerprintImage()
        Try
            ' Clears the AddImage2 column for this UID. binImgArray2 in memory is kept.
            Dim bResult As Boolean = data.ExecuteNonQuery(data.GetConnectionString(), "UPDATE Customers SET AddImage2 = '' WHERE CustomerID = '" & rq(Me.UID) & "'")
            If Not bResult Then
                Throw data.LastDataError.GetException()
                Exit Sub
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function OrderByColumns(ByVal OrderBy As String) As String
        ' WHERE 1 = 0 returns the table's columns with no rows, giving a current schema to check
        ' names against. The check costs one query per call.
        Dim ds As DataSet = data.ExecuteDataset(data.GetConnectionString(), "SELECT * FROM Customers WHERE 1 = 0")
        Dim names As New List(Of String)
        ' Example: " CustomerLast, [CustomerFirst] " splits, trims and drops the brackets, giving
        ' "CustomerLast,CustomerFirst". An entry such as "CustomerLast DESC" is not a column name
        ' and is rejected.
        For Each part As String In OrderBy.Split(","c)
            Dim name As String = part.Trim().TrimStart("["c).TrimEnd("]"c)
            If Not ds.Tables(0).Columns.Contains(name) Then
                ' Any name that is not a column ends the whole call with an ArgumentException.
                ' This keeps caller text out of the ORDER BY clause.
                Throw New ArgumentException("Unknown sort column: " & name, "OrderBy")
            End If
            ' The schema's own spelling of the column name is used, not the caller's text.
            names.Add(ds.Tables(0).Columns(name).ColumnName)
        Next
        Return String.Join(",", names)
    End Function

    Private Function GetPicture(ByVal PictureData() As Byte) As Image
        Try
            ' The stream is left open, because Image.FromStream needs its stream for the lifetime
            ' of the image it returns.
            Dim strm As New System.IO.MemoryStream()
            strm.Write(PictureData, 0, PictureData.Length)
            Return System.Drawing.Image.FromStream(strm)
        Catch ex As Exception
            ' Any failure returns Nothing: a Nothing array, an empty array, or bytes that are not
            ' an image. Callers therefore cannot tell a missing picture from an unreadable one.
            Return Nothing
        End Try
    End Function
#End Region

End Class
