Imports System.Drawing

''' <summary>
''' This class provides a self-contained access point for Company related functions such as Add, Update and Find
''' </summary>
''' <remarks>This Class Must be instantiated with the PeldaLinHelper class that contains the connection information to the local database</remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<System.Runtime.InteropServices.Guid("F5D17E44-78AC-4d97-B068-41EAA54E7C14")> _
<Serializable()> _
Public Class Company
    ''' <summary>
    ''' The connection helper used for every database call and for the database type passed to
    ''' ConvertToDateTime.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper
    Private strUID, strCompanyName, strAddress1, strAddress2, strCity, strState As String
    Private strZipCode, strPhone, strFax, strFeeTable As String
    ''' <summary>
    ''' New objects are inserted as active until Active is set to False.
    ''' </summary>
    Private bActive As Boolean = True
    Private strSSN, strIDNo, strIssuedBy, strIDType As String
    Private dtDOB, dtDLExp As String
    Private intSex As Integer
    Private binPicture, binImage1, binImage2 As Image
    ''' <summary>
    ''' These byte arrays, not the Image fields above, are what gets written to and read from the
    ''' database.
    ''' </summary>
    Private binPicArray(), binImgArray1(), binImgArray2() As Byte

    Private bBOF, bEOF As Boolean
    Private lngCount As Long

    ''' <summary>
    ''' Starts as ActiveOnly, so Find on a fresh object skips inactive companies.
    ''' </summary>
    Private intActiveType As Integer = ActiveTypes.ActiveOnly
    Private bDummyMode As Integer


    ''' <summary>
    ''' Applied as ASC or DESC once, after the whole OrderBy list.
    ''' </summary>
    Public Enum Direction As Integer
        Ascending = 1
        Descending = 2
    End Enum


    Public Property PicturePath() As String
    Public Property AdditionalImage1Path() As String
    Public Property AdditionalImage2Path() As String
    Public Property CompanyType() As CompanyTypes
    Public Property DefaultConductor() As String

    Private dtLastUsed As Date

    ''' <summary>
    ''' This property gets and sets which Companies to include in a Find function
    ''' </summary>
    ''' <remarks>Possible values are All Companies, Active Only and Inactive Only</remarks>
    Public Enum ActiveTypes As Integer
        ''' <summary>
        ''' ActiveOnly and InactiveOnly filter on Active = 1 and Active = 0. AllCompanies adds no
        ''' Active condition.
        ''' </summary>
        AllCompanies = -1
        InactiveOnly = 0
        ActiveOnly = 1
    End Enum

    ''' <summary>
    ''' These numbers are stored in the CompanyType column and used by the Find type filter. 0 is
    ''' also the value of an unset CompanyType property.
    ''' </summary>
    Public Enum CompanyTypes As Integer
        Company = 9
        CheckMaker = 0
        Officer = 2
    End Enum

    Public Enum Sexes As Integer
        None = 0
        Male = 1
        Female = 2
    End Enum

    ''' <summary>
    ''' Gets and Sets the PeldaLinHelper Class representing the current connection to the local database
    ''' </summary>
    ''' <value>A PeldaLinHelper object</value>
    Public Property DataConnection() As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal Value As PeldaLin.PeldaLinHelper)
            data = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the Last Used Date the Company was last used in a Transaction
    ''' </summary>
    Public ReadOnly Property LastUsed() As Date
        Get
            Return dtLastUsed
        End Get
    End Property

    ''' <summary>
    ''' Returns the globally unique identifier for this class
    ''' </summary>
    ''' <value>A string value containing the GUID</value>
    ''' <remarks>The GUID is generated at time of calling the AddNew function,
    ''' so this property will always return a Null value until after the AddNew function has been called.</remarks>
    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    ''' <summary>
    ''' Returns the Name of the Company
    ''' </summary>
    Public Property CompanyName() As String
        Get
            Return strCompanyName
        End Get
        Set(ByVal Value As String)
            strCompanyName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first line of the Company address
    ''' </summary>
    ''' <value>A String Value</value>
    ''' <remarks>Address1, along with Address2, City, State and Zip comprise the complete mailing address of the Company.
    ''' Division of the mailing address is based on the United States Postal Service guidelines.</remarks>
    Public Property Address1() As String
        Get
            Return strAddress1
        End Get
        Set(ByVal Value As String)
            strAddress1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the second line of the Company address
    ''' </summary>
    ''' <value>A String Value</value>
    ''' <remarks>Address1, along with Address2, City, State and Zip comprise the complete mailing address of the Company.
    ''' Division of the mailing address is based on the United States Postal Service guidelines.</remarks>
    Public Property Address2() As String
        Get
            Return strAddress2
        End Get
        Set(ByVal Value As String)
            strAddress2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the City of the Company address
    ''' </summary>
    ''' <value>A String Value</value>
    ''' <remarks>Address1, along with Address2, City, State and Zip comprise the complete mailing address of the Company.
    ''' Division of the mailing address is based on the United States Postal Service guidelines.</remarks>
    Public Property City() As String
        Get
            Return strCity
        End Get
        Set(ByVal Value As String)
            strCity = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the State of the Company address
    ''' </summary>
    ''' <value>A String Value</value>
    ''' <remarks>Address1, along with Address2, City, State and Zip comprise the complete mailing address of the Company.
    ''' Division of the mailing address is based on the United States Postal Service guidelines.</remarks>
    Public Property State() As String
        Get
            Return strState
        End Get
        Set(ByVal Value As String)
            strState = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the ZipCode of the Company address
    ''' </summary>
    ''' <value>A String Value</value>
    ''' <remarks>Address1, along with Address2, City, State and Zip comprise the complete mailing address of the Company.
    ''' Division of the mailing address is based on the United States Postal Service guidelines.</remarks>
    Public Property ZipCode() As String
        Get
            Return strZipCode
        End Get
        Set(ByVal Value As String)
            strZipCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the which Company to include in a Find function
    ''' </summary>
    ''' <remarks>Possible values are All Companies, Active Only and Inactive Only
    ''' </remarks>
    Public Property ActiveType() As ActiveTypes
        Get
            Return intActiveType
        End Get
        Set(ByVal Value As ActiveTypes)
            intActiveType = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the Telephone number of this Company
    ''' </summary>
    ''' <value>A String value</value>
    ''' <remarks>The Telephone number should be entered in the format
    ''' (999)999-9999 for readability purposes, but is not mandatory</remarks>
    Public Property Phone() As String
        Get
            Return strPhone
        End Get
        Set(ByVal Value As String)
            strPhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the Fax number of this Company
    ''' </summary>
    ''' <value>A String value</value>
    ''' <remarks>The Fax number should be entered in the format
    ''' (999)999-9999 for readability purposes, but is not mandatory</remarks>
    Public Property Fax() As String
        Get
            Return strFax
        End Get
        Set(ByVal Value As String)
            strFax = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and Sets the fee table used to calculate the transaction fee
    ''' </summary>
    ''' <value>A MelvaLor Fee Table</value>
    Public Property FeeTable() As String
        Get
            Return strFeeTable
        End Get
        Set(ByVal Value As String)
            strFeeTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and Sets the Dummy Mode for this Company
    ''' </summary>
    Public Property DummyMode() As Integer
        Get
            Return bDummyMode
        End Get
        Set(ByVal Value As Integer)
            bDummyMode = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets and sets the value that determines if this Company is active
    ''' </summary>
    ''' <remarks>False indicates the Company is not active</remarks>
    Public Property Active() As Boolean
        Get
            Return bActive
        End Get
        Set(ByVal Value As Boolean)
            bActive = Value
        End Set
    End Property

    ''' <summary>
    ''' gets and sets the identification number from an I.D. Card for this Company
    ''' </summary>
    ''' <value>A String Value consisting of numbers and letters</value>
    Public Property IDNumber() As String
        Get
            Return strIDNo
        End Get
        Set(ByVal Value As String)
            strIDNo = Value
        End Set
    End Property


    ''' <summary>
    ''' gets and sets the I.D. card type for this Company
    ''' </summary>
    ''' <value>A String Value consisting of numbers and letters</value>
    ''' <remarks>This property stores simple text and is not searchable.</remarks>
    Public Property IDType() As String
        Get
            Return strIDType
        End Get
        Set(ByVal Value As String)
            strIDType = Value
        End Set
    End Property

    ''' <summary>
    ''' gets and sets the jurisdiction for this I.D. Card for this Company
    ''' </summary>
    ''' <value>A String Value consisting of numbers and letters</value>
    ''' <remarks>This property stores simple text and is not searchable</remarks>
    Public Property IssuedBy() As String
        Get
            Return strIssuedBy
        End Get
        Set(ByVal Value As String)
            strIssuedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' gets and sets the expiration date for this I.D. Card for this Company
    ''' </summary>
    ''' <value>A Local Date String</value>
    ''' <remarks>This property stores simple Date data and is not searchable</remarks>
    Public Property DLExpireDate() As String
        Get
            Return dtDLExp
        End Get
        Set(ByVal Value As String)
            ' IsDate follows the current culture. An accepted string is kept as typed, and
            ' anything else becomes "".
            If IsDate(Value) Then
                dtDLExp = Value
            Else
                dtDLExp = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets and sets the Social Security number for this Company
    ''' </summary>
    ''' <value>A Numeric String Value
    ''' </value>
    Public Property SSN() As String
        Get
            Return strSSN
        End Get
        Set(ByVal Value As String)
            strSSN = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the Date of Birth for this Company
    ''' </summary>
    ''' <remarks>A value that is not a date is stored as an empty string</remarks>
    Public Property DOB() As String
        Get
            Return dtDOB
        End Get
        Set(ByVal Value As String)
            ' Same rule as DLExpireDate. An empty DOB is written as NULL by AddNew and Update.
            If IsDate(Value) Then
                dtDOB = Value
            Else
                dtDOB = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the gender of this Company
    ''' </summary>
    ''' <value>A Sexes Value of Male or Female</value>
    ''' <remarks>This Enumeration provides a 1 for Male and a 2 for Female. A value of 0 indicates neither.</remarks>
    Public Property Sex() As Sexes
        Get
            Return intSex
        End Get
        Set(ByVal Value As Sexes)
            intSex = Value
        End Set

    End Property


    ''' <summary>
    ''' Gets and sets the Picture related to this Company
    ''' </summary>
    ''' <value>Requires assignment of a System.Drawing.Image object</value>
    Public Property Picture() As Image
        Get
            ' Each get decodes the stored bytes into a new Image, so two reads return two separate
            ' objects.
            Try
                Return GetPicture(binPicArray)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal value As Image)
            Try
                If Not IsNothing(value) Then
                    Dim ms As New System.IO.MemoryStream
                    ' Every image is re-encoded as JPEG whatever its source format. These bytes
                    ' are what AddNew and Update store. JPEG is lossy, so reading an image and
                    ' assigning it back stores a re-compressed copy.
                    value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binPicArray = ms.ToArray
                    binPicture = value
                    ' ToArray has already copied the bytes, so closing the stream does not affect
                    ' binPicArray.
                    ms.Flush()
                    ms.Close()
                Else
                    ' Nothing clears the bytes, and the next AddNew or Update writes '' to the
                    ' Picture column.
                    binPicArray = Nothing
                    binPicture = Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same storage rules as Picture, for the AddImage1 column.
    ''' </summary>
    Public Property AdditionalImage1() As Image
        Get
            Try
                Return GetPicture(binImgArray1)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binImgArray1 = ms.ToArray
                    binImage1 = value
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

    ''' <summary>
    ''' Same storage rules as Picture, for the AddImage2 column.
    ''' </summary>
    Public Property AdditionalImage2() As Image
        Get
            Try
                Return GetPicture(binImgArray2)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    value.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binImgArray2 = ms.ToArray
                    binImage2 = value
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


    ''' <summary>
    ''' Adds a new company to the system
    ''' </summary>
    ''' <remarks>
    ''' <para>Upon successful completion of this function, the Company.UID property will be set to the globally
    ''' unique string value that identifies this Company record.</para>
    ''' </remarks>
    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds a new company to the system, optionally keeping the current UID
    ''' </summary>
    ''' <remarks>
    ''' <para>Upon successful completion of this function, the Company.UID property will be set to the globally
    ''' unique string value that identifies this Company record.</para>
    ''' </remarks>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim bInsert As Boolean
            Dim strInsert As String
            Dim strGUID As String
            If Not OverrideUID Then
                ' NewGuid().ToString gives the 36-character hyphenated form, 8-4-4-4-12 hex
                ' digits, which is stored as CompanyID.
                strGUID = System.Guid.NewGuid.ToString
            Else
                ' strUID is filled only by an earlier AddNew or by a load from the database,
                ' because UID has no setter. The object must already carry a UID for this insert
                ' to reuse it.
                strGUID = Me.strUID
            End If
            strInsert = "INSERT INTO Company ("
            strInsert += "CompanyID"
            strInsert += ",CompanyName"
            strInsert += ",Address1"
            strInsert += ",Address2"
            strInsert += ",City"
            strInsert += ",State"
            strInsert += ",Zip"
            strInsert += ",Phone"
            strInsert += ",Fax"
            strInsert += ",SSN"
            strInsert += ",IDNo"
            strInsert += ",IDType"
            strInsert += ",IssuedBy"
            strInsert += ",DLExpireDate"
            strInsert += ",DOB"
            strInsert += ",Sex"
            strInsert += ",PicturePath"
            strInsert += ",AddImage1Path"
            strInsert += ",AddImage2Path"
            strInsert += ",FeeTable"
            strInsert += ",DummyMode"
            strInsert += ",Active"
            strInsert += ",CompanyType"
            strInsert += ",DefaultConductor"
            strInsert += ")"

            ' VB treats Nothing as equal to "", so a DOB that was never set or was loaded as NULL
            ' also takes the NULL branch. The DOB setter already turns non-dates into "", so only
            ' a value IsDate accepted reaches ConvertToDateTime.
            If dtDOB <> "" Then
                strInsert &= " VALUES("
                strInsert = strInsert & "'" & strGUID & "'"
                strInsert = strInsert & ",'" & rq(Me.CompanyName) & "'"
                strInsert = strInsert & ",'" & rq(strAddress1) & "'"
                strInsert = strInsert & ",'" & rq(strAddress2) & "'"
                strInsert = strInsert & ",'" & rq(strCity) & "'"
                strInsert = strInsert & ",'" & rq(strState) & "'"
                strInsert = strInsert & ",'" & rq(strZipCode) & "'"
                strInsert = strInsert & ",'" & rq(strPhone) & "'"
                strInsert = strInsert & ",'" & rq(strFax) & "'"
                strInsert = strInsert & ",'" & rq(strSSN) & "'"
                strInsert = strInsert & ",'" & rq(strIDNo) & "'"
                strInsert = strInsert & ",'" & rq(strIDType) & "'"
                strInsert = strInsert & ",'" & rq(strIssuedBy) & "'"
                strInsert = strInsert & ",'" & rq(Me.DLExpireDate) & "'"
                ' DOB is converted for the database type in use. DLExpireDate above is written as
                ' plain quoted text.
                strInsert = strInsert & ",'" & ConvertToDateTime(Me.data.LoginInfo.DatabaseType, dtDOB) & "'"
                ' Sex is written unquoted as its enum number: 0, 1 or 2.
                strInsert = strInsert & "," & intSex & ""
                strInsert = strInsert & ",'" & rq(Me.PicturePath) & "'"
                strInsert = strInsert & ",'" & rq(Me.AdditionalImage1Path) & "'"
                strInsert = strInsert & ",'" & rq(Me.AdditionalImage2Path) & "'"
                strInsert = strInsert & ",'" & rq(strFeeTable) & "'"
                strInsert = strInsert & "," & bDummyMode & ""
                ' Convert.ToInt32 turns True into 1 and False into 0. These are the same values
                ' Find filters on for ActiveOnly and InactiveOnly.
                strInsert = strInsert & "," & System.Convert.ToInt32(Me.bActive) & ""
                ' Stored as the enum number: Company 9, CheckMaker 0, Officer 2.
                strInsert = strInsert & "," & CType(CompanyType, Integer) & ""
                strInsert = strInsert & ",'" & rq(DefaultConductor) & "'"
                strInsert = strInsert & ")"
            Else 'no date or date is blank
                strInsert &= " VALUES("
                strInsert = strInsert & "'" & strGUID & "'"
                strInsert = strInsert & ",'" & rq(Me.CompanyName) & "'"
                strInsert = strInsert & ",'" & rq(strAddress1) & "'"
                strInsert = strInsert & ",'" & rq(strAddress2) & "'"
                strInsert = strInsert & ",'" & rq(strCity) & "'"
                strInsert = strInsert & ",'" & rq(strState) & "'"
                strInsert = strInsert & ",'" & rq(strZipCode) & "'"
                strInsert = strInsert & ",'" & rq(strPhone) & "'"
                strInsert = strInsert & ",'" & rq(strFax) & "'"
                strInsert = strInsert & ",'" & rq(strSSN) & "'"
                strInsert = strInsert & ",'" & rq(strIDNo) & "'"
                strInsert = strInsert & ",'" & rq(strIDType) & "'"
                strInsert = strInsert & ",'" & rq(strIssuedBy) & "'"
                strInsert = strInsert & ",'" & rq(Me.DLExpireDate) & "'"
                strInsert = strInsert & ",NULL"
                strInsert = strInsert & "," & intSex & ""
                strInsert = strInsert & ",'" & rq(Me.PicturePath) & "'"
                strInsert = strInsert & ",'" & rq(Me.AdditionalImage1Path) & "'"
                strInsert = strInsert & ",'" & rq(Me.AdditionalImage2Path) & "'"
                strInsert = strInsert & ",'" & rq(strFeeTable) & "'"
                strInsert = strInsert & "," & bDummyMode & ""
                strInsert = strInsert & "," & System.Convert.ToInt32(Me.bActive) & ""
                strInsert = strInsert & "," & CType(CompanyType, Integer) & ""
                strInsert = strInsert & ",'" & rq(DefaultConductor) & "'"
                strInsert = strInsert & ")"
            End If


            ' The row is inserted before strUID is set and before the image writes, because
            ' AddPicture, AddImage and AddImage2 update the row found by Me.UID. If the insert
            ' fails, UID keeps its old value and no image is written.
            bInsert = data.ExecuteNonQuery(data.GetConnectionString, strInsert)
            If Not bInsert Then
                Throw data.LastDataError.GetException
            End If
            strUID = strGUID
            AddPicture()
            AddImage()
            AddImage2()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the stored Company record with the current property values
    ''' </summary>
    ''' <remarks>
    ''' <para>This is useful only if one of the properties has been changed or updated.</para>
    ''' <para>The following values <b>CANNOT</b> be changed:
    ''' Company.UID. Attempting to change UID will result in no row being Updated.
    ''' </para></remarks>
    Public Sub Update()
        ' Every listed column is overwritten from the current properties, so whatever this object
        ' holds is written back as it stands. DummyMode is not in this statement and keeps its
        ' stored value.
        Try
            Dim strUpdate As String
            Dim bUpdate As Boolean
            strUpdate = ""
            If dtDOB <> "" Then
                strUpdate = "UPDATE Company SET CompanyName = '" & rq(Me.CompanyName) & "'"
                strUpdate = strUpdate & ",Address1 = '" & rq(Me.Address1) & "'"
                strUpdate = strUpdate & ",Address2 = '" & rq(Me.Address2) & "'"
                strUpdate = strUpdate & ",City = '" & rq(Me.City) & "'"
                strUpdate = strUpdate & ",State = '" & rq(Me.State) & "'"
                strUpdate = strUpdate & ",Zip = '" & rq(Me.ZipCode) & "'"
                strUpdate = strUpdate & ",Phone = '" & rq(Me.Phone) & "'"
                strUpdate = strUpdate & ",Fax = '" & rq(Me.Fax) & "'"
                strUpdate = strUpdate & ",IDNo = '" & rq(Me.IDNumber) & "'"
                strUpdate = strUpdate & ",SSN = '" & rq(Me.SSN) & "'"
                strUpdate = strUpdate & ",IDType = '" & rq(Me.IDType) & "'"
                strUpdate = strUpdate & ",DOB = '" & ConvertToDateTime(Me.data.LoginInfo.DatabaseType, dtDOB) & "'"
                strUpdate = strUpdate & ",Sex = " & CType(Me.Sex, String) & ""
                strUpdate = strUpdate & ",IssuedBy = '" & rq(Me.IssuedBy) & "'"
                strUpdate = strUpdate & ",DLExpireDate = '" & rq(Me.DLExpireDate) & "'"
                strUpdate = strUpdate & ",PicturePath = '" & rq(Me.PicturePath) & "'"
                strUpdate = strUpdate & ",AddImage1Path = '" & rq(Me.AdditionalImage1Path) & "'"
                strUpdate = strUpdate & ",AddImage2Path = '" & rq(Me.AdditionalImage2Path) & "'"
                strUpdate = strUpdate & ",FeeTable = '" & rq(strFeeTable) & "'"
                strUpdate = strUpdate & ",Active = " & System.Convert.ToInt32(Me.bActive) & ""
                strUpdate = strUpdate & ",CompanyType = " & CType(Me.CompanyType, Integer) & ""
                strUpdate = strUpdate & ",DefaultConductor = '" & rq(DefaultConductor) & "'"
                strUpdate = strUpdate & " WHERE CompanyID = '" & strUID & "'"
            Else
                strUpdate = "UPDATE Company SET CompanyName = '" & rq(Me.CompanyName) & "'"
                strUpdate = strUpdate & ",Address1 = '" & rq(Me.Address1) & "'"
                strUpdate = strUpdate & ",Address2 = '" & rq(Me.Address2) & "'"
                strUpdate = strUpdate & ",City = '" & rq(Me.City) & "'"
                strUpdate = strUpdate & ",State = '" & rq(Me.State) & "'"
                strUpdate = strUpdate & ",Zip = '" & rq(Me.ZipCode) & "'"
                strUpdate = strUpdate & ",Phone = '" & rq(Me.Phone) & "'"
                strUpdate = strUpdate & ",Fax = '" & rq(Me.Fax) & "'"
                strUpdate = strUpdate & ",IDNo = '" & rq(Me.IDNumber) & "'"
                strUpdate = strUpdate & ",SSN = '" & rq(Me.SSN) & "'"
                strUpdate = strUpdate & ",IDType = '" & rq(Me.IDType) & "'"
                strUpdate = strUpdate & ",DOB = NULL"
                strUpdate = strUpdate & ",Sex = " & CType(Me.Sex, String) & ""
                strUpdate = strUpdate & ",IssuedBy = '" & rq(Me.IssuedBy) & "'"
                strUpdate = strUpdate & ",DLExpireDate = '" & rq(Me.DLExpireDate) & "'"
                strUpdate = strUpdate & ",PicturePath = '" & rq(Me.PicturePath) & "'"
                strUpdate = strUpdate & ",AddImage1Path = '" & rq(Me.AdditionalImage1Path) & "'"
                strUpdate = strUpdate & ",AddImage2Path = '" & rq(Me.AdditionalImage2Path) & "'"
                strUpdate = strUpdate & ",FeeTable = '" & rq(strFeeTable) & "'"
                strUpdate = strUpdate & ",Active = " & System.Convert.ToInt32(Me.bActive) & ""
                strUpdate = strUpdate & ",CompanyType = " & CType(Me.CompanyType, Integer) & ""
                strUpdate = strUpdate & ",DefaultConductor = '" & rq(DefaultConductor) & "'"
                strUpdate = strUpdate & " WHERE CompanyID = '" & strUID & "'"
            End If
            ' The image columns are written first, each as a separate statement. A failing image
            ' write stops the field UPDATE below from running. A failure in the field UPDATE
            ' leaves any image changes already stored.
            AddPicture()
            AddImage()
            AddImage2()
            bUpdate = data.ExecuteNonQuery(data.GetConnectionString, strUpdate)
            If Not bUpdate Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Defaults are no sort, ascending and at most 100 rows, filtered by this object's properties.
    ''' </summary>
    Public Overloads Function Find() As Company()
        Return Me.Find("")
    End Function

    Public Overloads Function Find(ByVal OrderBy As String) As Company()
        Return Me.Find(OrderBy, ZaldaLia.Company.Direction.Ascending)
    End Function

    ''' <summary>
    ''' Returns and array of Company Objects
    ''' </summary>
    ''' <param name="OrderBy">An Optional Add-on to the SQL 'SELECT' statement</param>
    ''' <param name="Direction">An Optional enumerated value of either Ascending, or Descending</param>
    ''' <remarks>
    ''' <para>This function is the primary access point for finding Companies in the system. Passing empty String values to the function will return All
    ''' Companies up to a maximum of 100 records.</para>
    ''' </remarks>
    Public Overloads Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Company()
        Return Me.Find(OrderBy, Direction, False)
    End Function

    ''' <summary>
    ''' Returns an array of Company Objects 
    ''' </summary>
    ''' <param name="OrderBy">An Optional Add-on to the SQL 'SELECT' statement</param>
    ''' <param name="Direction">An Optional enumerated value of either Ascending, or Descending</param>
    ''' <param name="IncludeInactive">An Optional Boolean Value; which Companies are included follows the ActiveType property</param>
    ''' <remarks>
    ''' <para>This function is the primary access point for finding Companies in the system. Passing empty String values to the function will return All
    ''' Companies up to a maximum of 100 records.</para>
    ''' </remarks>
    Public Overloads Function Find( _
           ByVal OrderBy As String, _
           ByVal Direction As Direction, _
           ByVal IncludeInactive As Boolean) As Company()
        Return Me.Find(OrderBy, Direction, IncludeInactive, 100)
    End Function

    ''' <summary>
    ''' Returns an array of Company objects
    ''' </summary>
    ''' <param name="TopN">An Integer value indicating the maximum number of records to return</param>
    ''' <remarks>
    ''' <para>This version of the Find() function ignores Date of Birth and Social Security Number data.</para>
    ''' </remarks>
    Public Overloads Function Find( _
            ByVal TopN As Integer) As Company()
        ' TopN is passed through with no sort, and 0 means no practical limit.
        Return Me.Find("", Direction.Ascending, False, TopN)
    End Function

    Public Overloads Function Find( _
           ByVal OrderBy As String, _
           ByVal Direction As Direction, _
           ByVal IncludeInactive As Boolean, _
           ByVal TopN As Integer) As Company()
        Try
            ' 0 means no practical limit; the query becomes TOP 1000000000.
            If TopN = 0 Then TopN = 1000000000
            Dim ds As System.Data.DataSet
            Dim arrResults(-1) As Company
            Dim intCounter As Integer
            Dim strSQL, strWhere As String
            ' The sort list is checked against the known columns before it is placed in the SQL
            ' text. An unknown name throws here.
            If OrderBy <> "" Then OrderBy = OrderByColumns(OrderBy)
            strWhere = ""
            ' Each property set on this object becomes a search condition, so Find searches by
            ' example using the object it is called on.
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyName", Me.strCompanyName, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Address1", strAddress1, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Address2", strAddress2, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "City", strCity, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "State", strState, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Zip", strZipCode, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Phone", strPhone, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Fax", strFax, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            ' CompanyType has no initializer, so a new object holds 0 (CheckMaker), and its
            ' searches return check makers only unless CompanyType is set. A value outside the
            ' three names adds no type filter.
            If Me.CompanyType = CompanyTypes.Officer Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=2", Main.DataType.oString, True)
            ElseIf Me.CompanyType = CompanyTypes.Company Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=9", Main.DataType.oString, True)
            ElseIf Me.CompanyType = CompanyTypes.CheckMaker Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=0", Main.DataType.oString, True)
            End If
            ' ActiveType starts as ActiveOnly (1). AllCompanies matches neither case and adds no
            ' Active condition.
            Select Case Me.ActiveType
                Case ActiveTypes.ActiveOnly
                    strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
                Case ActiveTypes.InactiveOnly
                    strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", "=0", Main.DataType.oString, True)
            End Select
            If strWhere <> "" Then
                strSQL = "SELECT TOP " & TopN & " * FROM Company WHERE " & strWhere
            Else
                strSQL = "SELECT TOP " & TopN & " * FROM Company " & strWhere
            End If
            ' The cut drops the last "AND", the character before it and everything after it. The
            ' statement is valid only when the final fragment from BuildSQLStatement ends in that
            ' joining AND. It runs before ORDER BY is appended, so the last AND found always
            ' belongs to the WHERE text.
            If strSQL.IndexOf("AND") <> -1 Then
                strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            End If
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        ' The direction is appended once after the whole list, so it binds only to
                        ' the last column. "City,DOB" with Descending sorts City ascending and DOB
                        ' descending.
                        strSQL = strSQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strSQL = strSQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ' With zero rows, this becomes ReDim arrResults(-1), an empty array rather than
            ' Nothing.
            ReDim arrResults(ds.Tables(0).Rows.Count - 1)
            For intCounter = 0 To ds.Tables(0).Rows.Count - 1
                ' Each result shares this object's connection helper. DummyMode is not read
                ' back, so results keep DummyMode 0.
                arrResults(intCounter) = New Company(data)
                arrResults(intCounter).strUID = ds.Tables(0).Rows(intCounter).Item("CompanyID")
                arrResults(intCounter).CompanyName = ds.Tables(0).Rows(intCounter).Item("CompanyName")
                arrResults(intCounter).Address1 = ds.Tables(0).Rows(intCounter).Item("Address1")
                arrResults(intCounter).Address2 = ds.Tables(0).Rows(intCounter).Item("Address2")
                arrResults(intCounter).City = ds.Tables(0).Rows(intCounter).Item("City")
                arrResults(intCounter).State = ds.Tables(0).Rows(intCounter).Item("State")
                arrResults(intCounter).ZipCode = ds.Tables(0).Rows(intCounter).Item("Zip")
                arrResults(intCounter).Phone = ds.Tables(0).Rows(intCounter).Item("Phone")
                arrResults(intCounter).Fax = ds.Tables(0).Rows(intCounter).Item("Fax")
                arrResults(intCounter).IDNumber = ds.Tables(0).Rows(intCounter).Item("IDNo")
                arrResults(intCounter).IDType = ds.Tables(0).Rows(intCounter).Item("IDType")
                arrResults(intCounter).IssuedBy = ds.Tables(0).Rows(intCounter).Item("IssuedBy")
                ' A NULL DOB is skipped and DOB stays Nothing, which AddNew and Update then write
                ' back as NULL.
                If Not IsDBNull(ds.Tables(0).Rows(intCounter).Item("DOB")) Then
                    arrResults(intCounter).DOB = ds.Tables(0).Rows(intCounter).Item("DOB")
                End If
                arrResults(intCounter).DLExpireDate = ds.Tables(0).Rows(intCounter).Item("DLExpireDate")
                arrResults(intCounter).Sex = ds.Tables(0).Rows(intCounter).Item("Sex")
                arrResults(intCounter).SSN = ds.Tables(0).Rows(intCounter).Item("SSN")
                arrResults(intCounter).binPicArray = ds.Tables(0).Rows(intCounter).Item("Picture")
                arrResults(intCounter).binImgArray1 = ds.Tables(0).Rows(intCounter).Item("AddImage1")
                arrResults(intCounter).binImgArray2 = ds.Tables(0).Rows(intCounter).Item("AddImage2")
                arrResults(intCounter).PicturePath = ds.Tables(0).Rows(intCounter).Item("PicturePath")
                arrResults(intCounter).AdditionalImage1Path = ds.Tables(0).Rows(intCounter).Item("AddImage1Path")
                arrResults(intCounter).AdditionalImage2Path = ds.Tables(0).Rows(intCounter).Item("AddImage2Path")
                arrResults(intCounter).FeeTable = ds.Tables(0).Rows(intCounter).Item("FeeTable")
                ' The stored Active value (0 or 1) becomes the result's ActiveType. Find called on
                ' a result then filters on that same active state.
                arrResults(intCounter).ActiveType = ds.Tables(0).Rows(intCounter).Item("Active")
                arrResults(intCounter).bActive = Convert.ToBoolean(ds.Tables(0).Rows(intCounter).Item("Active"))
                arrResults(intCounter).dtLastUsed = CDate(ds.Tables(0).Rows(intCounter).Item("LastUsed"))
                arrResults(intCounter).DefaultConductor = ds.Tables(0).Rows(intCounter).Item("DefaultConductor")
                arrResults(intCounter).CompanyType = ds.Tables(0).Rows(intCounter).Item("CompanyType")
            Next
            Return arrResults
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This version of Find ignores pictures in its results
    ''' </summary>
    ''' <param name="TopN">The maximum number of results to return</param>
    ''' <param name="OrderBy">The Field to sort by</param>
    ''' <param name="Direction">The direction to sort</param>
    ''' <param name="IncludeInactive">Which Companies are included follows the ActiveType property</param>
    ''' <returns>Array of Company objects</returns>
    Public Overloads Function FindNoImages( _
           ByVal OrderBy As String, _
           ByVal Direction As Direction, _
           ByVal IncludeInactive As Boolean, _
           ByVal TopN As Integer) As Company()
        Try
            ' Same as Find: 0 becomes TOP 1000000000.
            If TopN = 0 Then TopN = 1000000000
            Dim ds As System.Data.DataSet
            Dim arrResults(-1) As Company
            Dim intCounter As Integer
            Dim strSQL, strWhere As String
            If OrderBy <> "" Then OrderBy = OrderByColumns(OrderBy)
            strWhere = ""
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyName", Me.strCompanyName, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Address1", strAddress1, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Address2", strAddress2, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "City", strCity, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "State", strState, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Zip", strZipCode, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Phone", strPhone, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Fax", strFax, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeTable", strFeeTable, Main.DataType.oString)
            strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "IDNo", strIDNo, Main.DataType.oString, True)
            If Me.CompanyType = CompanyTypes.Officer Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=2", Main.DataType.oString, True)
            ElseIf Me.CompanyType = CompanyTypes.Company Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=9", Main.DataType.oString, True)
            ElseIf Me.CompanyType = CompanyTypes.CheckMaker Then
                strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CompanyType", "=0", Main.DataType.oString, True)
            End If
            Select Case Me.ActiveType
                Case ActiveTypes.ActiveOnly
                    strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)
                Case ActiveTypes.InactiveOnly
                    strWhere = strWhere & Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", "=0", Main.DataType.oString, True)
            End Select
            If strWhere <> "" Then
                strSQL = "SELECT TOP " & TopN & " * FROM Company WHERE " & strWhere
            Else
                strSQL = "SELECT TOP " & TopN & " * FROM Company " & strWhere
            End If
            ' Same trailing-AND cut as in Find. Keep both in step with what BuildSQLStatement
            ' returns, and keep it ahead of the ORDER BY step.
            If strSQL.IndexOf("AND") <> -1 Then
                strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            End If
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        strSQL = strSQL & " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strSQL = strSQL & " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ReDim arrResults(ds.Tables(0).Rows.Count - 1)
            ' The image bytes are not copied to the results, even though the query selects every
            ' column: their arrays are left empty, so Update keeps the stored images. DummyMode is
            ' not read, so results keep DummyMode 0.
            For intCounter = 0 To ds.Tables(0).Rows.Count - 1
                arrResults(intCounter) = New Company(data)
                arrResults(intCounter).strUID = ds.Tables(0).Rows(intCounter).Item("CompanyID")
                arrResults(intCounter).CompanyName = ds.Tables(0).Rows(intCounter).Item("CompanyName")
                arrResults(intCounter).Address1 = ds.Tables(0).Rows(intCounter).Item("Address1")
                arrResults(intCounter).Address2 = ds.Tables(0).Rows(intCounter).Item("Address2")
                arrResults(intCounter).City = ds.Tables(0).Rows(intCounter).Item("City")
                arrResults(intCounter).State = ds.Tables(0).Rows(intCounter).Item("State")
                arrResults(intCounter).ZipCode = ds.Tables(0).Rows(intCounter).Item("Zip")
                arrResults(intCounter).Phone = ds.Tables(0).Rows(intCounter).Item("Phone")
                arrResults(intCounter).Fax = ds.Tables(0).Rows(intCounter).Item("Fax")
                arrResults(intCounter).IDNumber = ds.Tables(0).Rows(intCounter).Item("IDNo")
                arrResults(intCounter).IDType = ds.Tables(0).Rows(intCounter).Item("IDType")
                arrResults(intCounter).IssuedBy = ds.Tables(0).Rows(intCounter).Item("IssuedBy")
                If Not IsDBNull(ds.Tables(0).Rows(intCounter).Item("DOB")) Then
                    arrResults(intCounter).DOB = ds.Tables(0).Rows(intCounter).Item("DOB")
                End If
                arrResults(intCounter).DLExpireDate = ds.Tables(0).Rows(intCounter).Item("DLExpireDate")
                arrResults(intCounter).Sex = ds.Tables(0).Rows(intCounter).Item("Sex")
                arrResults(intCounter).SSN = ds.Tables(0).Rows(intCounter).Item("SSN")
                arrResults(intCounter).FeeTable = ds.Tables(0).Rows(intCounter).Item("FeeTable")
                arrResults(intCounter).ActiveType = ds.Tables(0).Rows(intCounter).Item("Active")
                arrResults(intCounter).bActive = Convert.ToBoolean(ds.Tables(0).Rows(intCounter).Item("Active"))
                arrResults(intCounter).dtLastUsed = CDate(ds.Tables(0).Rows(intCounter).Item("LastUsed"))
                arrResults(intCounter).DefaultConductor = ds.Tables(0).Rows(intCounter).Item("DefaultConductor")
                arrResults(intCounter).CompanyType = ds.Tables(0).Rows(intCounter).Item("CompanyType")
                arrResults(intCounter).PicturePath = ds.Tables(0).Rows(intCounter).Item("PicturePath")
                arrResults(intCounter).AdditionalImage1Path = ds.Tables(0).Rows(intCounter).Item("AddImage1Path")
                arrResults(intCounter).AdditionalImage2Path = ds.Tables(0).Rows(intCounter).Item("AddImage2Path")
                arrResults(intCounter).binPicArray = New Byte() {}
                arrResults(intCounter).binImgArray1 = New Byte() {}
                arrResults(intCounter).binImgArray2 = New Byte() {}
            Next
            Return arrResults
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same defaults as Find(): no sort, ascending and at most 100 rows.
    ''' </summary>
    Public Overloads Function FindNoImages() As Company()
        Return Me.FindNoImages("")
    End Function

    Public Overloads Function FindNoImages(ByVal OrderBy As String) As Company()
        Return Me.FindNoImages(OrderBy, ZaldaLia.Company.Direction.Ascending)
    End Function

    Public Overloads Function FindNoImages(ByVal OrderBy As String, ByVal Direction As Direction) As Company()
        Return Me.FindNoImages(OrderBy, Direction, False)
    End Function

    Public Overloads Function FindNoImages( _
           ByVal OrderBy As String, _
           ByVal Direction As Direction, _
           ByVal IncludeInactive As Boolean) As Company()
        Return Me.FindNoImages(OrderBy, Direction, IncludeInactive, 100)
    End Function

    Public Overloads Function FindNoImages( _
            ByVal TopN As Integer) As Company()
        Return Me.FindNoImages("", Direction.Ascending, False, TopN)
    End Function

    ''' <summary>
    ''' Returns the singular Company Object for this record
    ''' </summary>
    ''' <remarks>
    ''' <para>This function should be used to Lookup a Company record by its UID rather than Find.</para>
    ''' </remarks>
    Public Function GetCompany(ByVal strUID As String) As Company
        Try
            ' An empty UID returns Nothing without querying, and so does an unmatched one, so
            ' callers must test for Nothing.
            If strUID = "" Then Return Nothing
            Dim objCompany As New Company(data)
            Dim ds As System.Data.DataSet
            Dim strSQL As String
            strSQL = "SELECT TOP 1 * FROM Company WHERE CompanyID = '" & rq(strUID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If
            objCompany.strUID = ds.Tables(0).Rows(0).Item("CompanyID")
            ' Name, address, phone, fax and fee table go through ToString, which turns a NULL into
            ' "". The other columns are assigned as they come.
            objCompany.CompanyName = ds.Tables(0).Rows(0).Item("CompanyName").ToString
            objCompany.Address1 = ds.Tables(0).Rows(0).Item("Address1").ToString
            objCompany.Address2 = ds.Tables(0).Rows(0).Item("Address2").ToString
            objCompany.City = ds.Tables(0).Rows(0).Item("City").ToString
            objCompany.State = ds.Tables(0).Rows(0).Item("State").ToString
            objCompany.ZipCode = ds.Tables(0).Rows(0).Item("Zip").ToString
            objCompany.Phone = ds.Tables(0).Rows(0).Item("Phone").ToString
            objCompany.Fax = ds.Tables(0).Rows(0).Item("Fax").ToString
            objCompany.IDNumber = ds.Tables(0).Rows(0).Item("IDNo")
            objCompany.IDType = ds.Tables(0).Rows(0).Item("IDType")
            objCompany.IssuedBy = ds.Tables(0).Rows(0).Item("IssuedBy")
            If Not IsDBNull(ds.Tables(0).Rows(0).Item("DOB")) Then
                objCompany.DOB = ds.Tables(0).Rows(0).Item("DOB")
            End If
            objCompany.DLExpireDate = ds.Tables(0).Rows(0).Item("DLExpireDate")
            objCompany.Sex = ds.Tables(0).Rows(0).Item("Sex")
            objCompany.SSN = ds.Tables(0).Rows(0).Item("SSN")
            objCompany.binPicArray = ds.Tables(0).Rows(0).Item("Picture")
            objCompany.binImgArray1 = ds.Tables(0).Rows(0).Item("AddImage1")
            objCompany.binImgArray2 = ds.Tables(0).Rows(0).Item("AddImage2")
            objCompany.PicturePath = ds.Tables(0).Rows(0).Item("PicturePath")
            objCompany.AdditionalImage1Path = ds.Tables(0).Rows(0).Item("AddImage1Path")
            objCompany.AdditionalImage2Path = ds.Tables(0).Rows(0).Item("AddImage2Path")
            objCompany.FeeTable = ds.Tables(0).Rows(0).Item("FeeTable").ToString
            objCompany.ActiveType = ds.Tables(0).Rows(0).Item("Active")
            objCompany.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))
            objCompany.dtLastUsed = CDate(ds.Tables(0).Rows(0).Item("LastUsed"))
            objCompany.DefaultConductor = ds.Tables(0).Rows(0).Item("DefaultConductor")
            objCompany.CompanyType = ds.Tables(0).Rows(0).Item("CompanyType")
            Return objCompany
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record with a fixed column list that leaves out Picture, AddImage1 and AddImage2.
    ''' The image arrays on the result are left empty, so its image properties return Nothing and
    ''' Update keeps the stored images. The empty-UID and zero-row rules are the same as in
    ''' GetCompany.
    ''' </summary>
    Public Function GetCompanyNoImages(ByVal strUID As String) As Company
        Try
            If strUID = "" Then Return Nothing
            Dim objCompany As New Company(data)
            Dim ds As System.Data.DataSet
            Dim strSQL, strFieldList As String
            strFieldList = "CompanyID,CompanyName,Address1,Address2,City,State,Zip,Phone,Fax,Active,AcctNo,FeeTable,DummyMode,LastUsed,IDNo,IDType,DOB,SSN,Sex,IssuedBy,DLExpireDate,PicturePath,AddImage1Path,AddImage2Path,LastUsed,DefaultConductor,CompanyType"
            strSQL = "SELECT TOP 1 " & strFieldList & " FROM Company WHERE CompanyID = '" & rq(strUID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing
            objCompany.strUID = ds.Tables(0).Rows(0).Item("CompanyID")
            objCompany.CompanyName = ds.Tables(0).Rows(0).Item("CompanyName").ToString
            objCompany.Address1 = ds.Tables(0).Rows(0).Item("Address1").ToString
            objCompany.Address2 = ds.Tables(0).Rows(0).Item("Address2").ToString
            objCompany.City = ds.Tables(0).Rows(0).Item("City").ToString
            objCompany.State = ds.Tables(0).Rows(0).Item("State").ToString
            objCompany.ZipCode = ds.Tables(0).Rows(0).Item("Zip").ToString
            objCompany.Phone = ds.Tables(0).Rows(0).Item("Phone").ToString
            objCompany.Fax = ds.Tables(0).Rows(0).Item("Fax").ToString
            objCompany.IDNumber = ds.Tables(0).Rows(0).Item("IDNo")
            objCompany.IDType = ds.Tables(0).Rows(0).Item("IDType")
            objCompany.IssuedBy = ds.Tables(0).Rows(0).Item("IssuedBy")
            If Not IsDBNull(ds.Tables(0).Rows(0).Item("DOB")) Then
                objCompany.DOB = ds.Tables(0).Rows(0).Item("DOB")
            End If
            objCompany.DLExpireDate = ds.Tables(0).Rows(0).Item("DLExpireDate")
            objCompany.Sex = ds.Tables(0).Rows(0).Item("Sex")
            objCompany.SSN = ds.Tables(0).Rows(0).Item("SSN")
            objCompany.FeeTable = ds.Tables(0).Rows(0).Item("FeeTable").ToString
            objCompany.ActiveType = ds.Tables(0).Rows(0).Item("Active")
            objCompany.bActive = Convert.ToBoolean(ds.Tables(0).Rows(0).Item("Active"))
            objCompany.dtLastUsed = CDate(ds.Tables(0).Rows(0).Item("LastUsed"))
            objCompany.DefaultConductor = ds.Tables(0).Rows(0).Item("DefaultConductor")
            objCompany.CompanyType = ds.Tables(0).Rows(0).Item("CompanyType")
            objCompany.PicturePath = ds.Tables(0).Rows(0).Item("PicturePath")
            objCompany.AdditionalImage1Path = ds.Tables(0).Rows(0).Item("AddImage1Path")
            objCompany.AdditionalImage2Path = ds.Tables(0).Rows(0).Item("AddImage2Path")
            objCompany.binPicArray = New Byte() {}
            objCompany.binImgArray1 = New Byte() {}
            objCompany.binImgArray2 = New Byte() {}
            Return objCompany
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Gets a list of Orphaned Companys (Company Records that don't match up with any Customer Banks)
    ''' </summary>
    ''' <returns>A Company Array</returns>
    Public Function GetOrphanedCompanies() As Company()
        Try
            Dim arrResults(-1) As Company
            Dim ds As System.Data.DataSet
            Dim intCounter As Integer
            Dim strSQL As String
            intCounter = 0
            ' Returns every Company row whose CompanyID is not found in CustBanks, active or not,
            ' with no row limit and no property filters. Under SQL NOT IN rules, a single NULL
            ' CompanyID in CustBanks makes the result empty.
            strSQL = "SELECT * FROM Company WHERE CompanyID NOT IN (SELECT CompanyID FROM CustBanks)"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            ReDim arrResults(ds.Tables(0).Rows.Count - 1)
            For intCounter = 0 To ds.Tables(0).Rows.Count - 1
                arrResults(intCounter) = New Company(data)
                arrResults(intCounter).strUID = ds.Tables(0).Rows(intCounter).Item("CompanyID")
                arrResults(intCounter).CompanyName = ds.Tables(0).Rows(intCounter).Item("CompanyName").ToString
                arrResults(intCounter).Address1 = ds.Tables(0).Rows(intCounter).Item("Address1").ToString
                arrResults(intCounter).Address2 = ds.Tables(0).Rows(intCounter).Item("Address2").ToString
                arrResults(intCounter).City = ds.Tables(0).Rows(intCounter).Item("City").ToString
                arrResults(intCounter).State = ds.Tables(0).Rows(intCounter).Item("State").ToString
                arrResults(intCounter).ZipCode = ds.Tables(0).Rows(intCounter).Item("Zip").ToString
                arrResults(intCounter).Phone = ds.Tables(0).Rows(intCounter).Item("Phone").ToString
                arrResults(intCounter).IDNumber = ds.Tables(0).Rows(intCounter).Item("IDNo")
                arrResults(intCounter).IDType = ds.Tables(0).Rows(intCounter).Item("IDType")
                arrResults(intCounter).IssuedBy = ds.Tables(0).Rows(intCounter).Item("IssuedBy")
                If Not IsDBNull(ds.Tables(0).Rows(intCounter).Item("DOB")) Then
                    arrResults(intCounter).DOB = ds.Tables(0).Rows(intCounter).Item("DOB")
                End If
                arrResults(intCounter).DLExpireDate = ds.Tables(0).Rows(intCounter).Item("DLExpireDate")
                arrResults(intCounter).Sex = ds.Tables(0).Rows(intCounter).Item("Sex")
                arrResults(intCounter).SSN = ds.Tables(0).Rows(intCounter).Item("SSN")
                arrResults(intCounter).binPicArray = ds.Tables(0).Rows(intCounter).Item("Picture")
                arrResults(intCounter).binImgArray1 = ds.Tables(0).Rows(intCounter).Item("AddImage1")
                arrResults(intCounter).binImgArray2 = ds.Tables(0).Rows(intCounter).Item("AddImage2")
                arrResults(intCounter).PicturePath = ds.Tables(0).Rows(intCounter).Item("PicturePath")
                arrResults(intCounter).AdditionalImage1Path = ds.Tables(0).Rows(intCounter).Item("AddImage1Path")
                arrResults(intCounter).AdditionalImage2Path = ds.Tables(0).Rows(intCounter).Item("AddImage2Path")
                arrResults(intCounter).Fax = ds.Tables(0).Rows(intCounter).Item("Fax").ToString
                arrResults(intCounter).FeeTable = ds.Tables(0).Rows(intCounter).Item("FeeTable").ToString
                arrResults(intCounter).ActiveType = ds.Tables(0).Rows(intCounter).Item("Active")
                arrResults(intCounter).bActive = Convert.ToBoolean(ds.Tables(0).Rows(intCounter).Item("Active"))
                arrResults(intCounter).dtLastUsed = CDate(ds.Tables(0).Rows(intCounter).Item("LastUsed"))
                arrResults(intCounter).DefaultConductor = ds.Tables(0).Rows(intCounter).Item("DefaultConductor")
                arrResults(intCounter).CompanyType = ds.Tables(0).Rows(intCounter).Item("CompanyType")
            Next
            Return arrResults
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks to see if this company has any Bad Checks, and returns True if they do and False if they don't
    ''' </summary>
    Public Function HasBadChecks() As Boolean
        Try
            Dim ds As New System.Data.DataSet
            Dim strSQL As String
            ' Only whether a matching row exists matters, so TOP 1 is enough. strUID must already
            ' be set by AddNew or by a load.
            strSQL = "SELECT TOP 1 * FROM Transactions WHERE CompanyID = '" & strUID & "' AND CurrentStatus = 5"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inactivates a Company
    ''' </summary>
    ''' <remarks>
    ''' <para>This subroutine sets the field Active to 'False' and can later be reversed with Company.Active = True and <see cref="Update">Company.Update()</see></para>
    ''' <para>To completely remove the Company record from the system, call Company.Delete(Company, True)</para>
    ''' </remarks>
    Public Sub Delete(ByVal Company As Company)
        Try
            ' Passing False only inactivates the record. Delete(Company, True) removes the row.
            Delete(Company, False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a Company, or inactivates it when MakePermanent is False
    ''' </summary>
    ''' <remarks>
    ''' <para>Use caution when calling this function.</para>
    ''' <para>The Company object passed must already be populated with a UID. Any other properties set on the object
    ''' will be ignored and the record will be deleted by its primary key.
    ''' If there was a fault during deletion, an exception will be thrown.</para>
    ''' </remarks>
    Public Sub Delete(ByVal Company As Company, ByVal MakePermanent As Boolean)
        Try
            Dim strDelete As String
            Dim bDelete As Boolean
            ' True removes the row. False only sets Active to 0, the same stored result as Active
            ' = False followed by Update. An inactivated row is still found when ActiveType is
            ' InactiveOnly or AllCompanies.
            If MakePermanent = True Then
                ' The target is the UID of the Company passed in, not of this object. This object
                ' only supplies the connection.
                strDelete = "DELETE FROM Company WHERE CompanyID = '" & rq(Company.UID) & "'"
            Else
                strDelete = "UPDATE Company SET Active = 0 WHERE CompanyID = '" & rq(Company.UID) & "'"
            End If
            bDelete = data.ExecuteNonQuery(data.GetConnectionString, strDelete)
            If Not bDelete Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the 'Company' class.
    ''' </summary>
    ''' <param name="DataObject">A complete instance of the PeldaLin.PeldaLinHelper object</param>
    ''' <remarks>This method must be called before any of the other DAO functions will succeed. The 
    ''' PeldaLinHelper object is the common database connection layer used for all database connections.</remarks>
    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        ' Every query and the DOB conversion go through data, so it must be set before any
        ' database call.
        data = DataObject
    End Sub

    Private Sub AddPicture()
        Try
            Dim bReturn, bReturn2 As Boolean
            ' There are three cases. Nothing writes '' to the column. An empty array leaves the
            ' column as stored. A non-empty array is sent as the @PICTURE parameter. So setting
            ' Picture to Nothing clears the stored picture on the next AddNew or Update.
            If Not IsNothing(binPicArray) Then
                If binPicArray.Length > 0 Then
                    bReturn = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Company SET Picture = @PICTURE WHERE CompanyID = '" & Me.UID & "'", "@PICTURE", binPicArray)
                    If Not bReturn Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                bReturn2 = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Company SET Picture = '' WHERE CompanyID = '" & Me.UID & "'")
                If Not bReturn2 Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub AddImage()
        Try
            Dim bReturn, bReturn2 As Boolean
            If Not IsNothing(Me.binImgArray1) Then
                If binImgArray1.Length > 0 Then
                    ' Same three cases as AddPicture, for the AddImage1 column.
                    bReturn = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Company SET AddImage1 = @PICTURE WHERE CompanyID = '" & Me.UID & "'", "@PICTURE", binImgArray1)
                    If Not bReturn Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                bReturn2 = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Company SET AddImage1 = '' WHERE CompanyID = '" & Me.UID & "'")
                If Not bReturn2 Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub AddImage2()
        Try
            Dim bReturn, bReturn2 As Boolean
            If Not IsNothing(Me.binImgArray2) Then
                If binImgArray2.Length > 0 Then
                    ' Same three cases as AddPicture, for the AddImage2 column.
                    bReturn = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Company SET AddImage2 = @PICTURE WHERE CompanyID = '" & Me.UID & "'", "@PICTURE", binImgArray2)
                    If Not bReturn Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                bReturn2 = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Company SET AddImage2 = '' WHERE CompanyID = '" & Me.UID & "'")
                If Not bReturn2 Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps a comma-separated sort list onto known column names, so only listed names reach the
    ''' ORDER BY text. Each term is trimmed and loses one pair of surrounding brackets, then is
    ''' matched without regard to case. The canonical spelling is returned. Example: " city ,[dob]"
    ''' becomes "City,DOB". An unknown or empty term, such as the trailing one in "City,", throws
    ''' ArgumentException naming OrderBy.
    ''' </summary>
    Private Function OrderByColumns(ByVal OrderBy As String) As String
        Dim arrColumns() As String = {"CompanyID", "CompanyName", "Address1", "Address2", "City", "State", "Zip", "Phone", "Fax", "Active", "AcctNo", "FeeTable", "DummyMode", "LastUsed", "IDNo", "IDType", "DOB", "SSN", "Sex", "IssuedBy", "DLExpireDate", "PicturePath", "AddImage1Path", "AddImage2Path", "DefaultConductor", "CompanyType", "Picture", "AddImage1", "AddImage2"}
        Dim arrTerms() As String = OrderBy.Split(","c)
        For intTerm As Integer = 0 To arrTerms.Length - 1
            Dim strTerm As String = arrTerms(intTerm).Trim
            ' The Length > 1 check keeps a lone "[" from being cut. "[]" becomes an empty term and
            ' then fails the lookup.
            If strTerm.Length > 1 AndAlso strTerm.StartsWith("[") AndAlso strTerm.EndsWith("]") Then
                strTerm = strTerm.Substring(1, strTerm.Length - 2).Trim
            End If
            Dim strMatch As String = Nothing
            For Each strColumn As String In arrColumns
                If String.Equals(strColumn, strTerm, StringComparison.OrdinalIgnoreCase) Then
                    strMatch = strColumn
                    Exit For
                End If
            Next
            If strMatch Is Nothing Then
                Throw New ArgumentException("Unknown sort column: " & strTerm, "OrderBy")
            End If
            arrTerms(intTerm) = strMatch
        Next
        Return String.Join(",", arrTerms)
    End Function

    Private Function GetPicture(ByVal PictureData() As Byte) As Image
        Try
            ' The stream is not closed, because Image.FromStream requires its stream to stay open
            ' for the lifetime of the returned Image.
            Dim ms As New System.IO.MemoryStream
            ' A Nothing array throws here, and an empty or unreadable one makes FromStream throw.
            ' Both land in the Catch, so the image getters return Nothing instead of raising.
            ms.Write(PictureData, 0, PictureData.Length)
            Return Image.FromStream(ms)
        Catch
            Return Nothing
        End Try
    End Function

End Class
