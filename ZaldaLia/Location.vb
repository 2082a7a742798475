' Maps one row of the Location table to an object and back. The properties hold a location's
' business, bank, check-service and licensing settings, and the inherited base supplies UID,
' CompanyName, address, phone, Email and Service* members. Every database call goes through the
' PeldaLinHelper in data, so DataConnection or the one-argument constructor must supply it before
' LocationExists, AddNew, Update, Delete or any Get method runs. AddNew and Update write the
' scalar columns first and then call AddCompanyLogo, which writes the logo bytes for the same
' LocationID in a second statement. The readers build new Location objects that share this helper,
' and they copy the logo bytes without decoding them.
Imports System.Drawing
Imports PeldaLin
Imports TCLocationBase

''' <summary>
''' Because the class is marked serializable, every instance field is part of the serialized form,
''' including data, the logo Image and the logo bytes.
''' </summary>
<Serializable()> _
Public Class Location
    Inherits TCLocationBase.TCLocationBaseHelper


    ''' <summary>
    ''' Database helper used by every query and statement in the class. It is Nothing after the
    ''' parameterless constructor until DataConnection is assigned, and each database method
    ''' dereferences it without a check.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper
    ''' <summary>
    ''' Kept in the integer intMelvaLorVersion and written to the MelvaLorVersion column as 0 or 1.
    ''' </summary>
    Public Enum MelvaLorVersions
        Full = 0
        Lite = 1
    End Enum
    ''' <summary>
    ''' Written with CInt, so the BusinessType column holds 0 to 3. On load, the column value is
    ''' assigned straight back to the enum property.
    ''' </summary>
    Public Enum BusinessTypes
        SoleProprietor = 0
        Partnership = 1
        Corporation = 2
        Other = 3
    End Enum
    ''' <summary>
    ''' Written as 0 or 1. On load, CBool turns any nonzero CheckGuardMode column into RealTime and
    ''' zero into Cached, so a stored 5 would also come back as RealTime.
    ''' </summary>
    Public Enum CheckGuardModes
        Cached = 0
        RealTime = 1
    End Enum

    Private intDrawerCount As Integer = 0
    Private strComputerID As String = ""
    Private lngBumpCode As Long = 0
    ''' <summary>
    ''' Starts as "DEMO". AddNew leaves RegCode out of its column list, so only Update writes this
    ''' value to the table.
    ''' </summary>
    Private strRegCode As String = "DEMO"
    Private strRegKey As String = ""
    Private strAccountNumber As String = ""
    Private strFEIN As String = ""
    Private strSEIN As String = ""
    Private strPermitNo As String = ""
    ''' <summary>
    ''' When never assigned, this holds the enum default 0, SoleProprietor, and that is what AddNew
    ''' stores.
    ''' </summary>
    Private eBusinessType As BusinessTypes
    Private strDBA As String = ""
    Private strBankRoutingNo As String = ""
    Private strBankAcctNo As String = ""
    Private strBankName As String = ""
    Private strBankAddress As String = ""
    Private strBankCity As String = ""
    Private strBankState As String = ""
    Private strBankZip As String = ""
    Private bUseCheckGuard As Boolean = False
    ''' <summary>
    ''' When never assigned, this holds 0 (Cached).
    ''' </summary>
    Private eCheckGuardMode As CheckGuardModes
    ''' <summary>
    ''' An Integer, not a Boolean. It is concatenated into SQL unchanged, so whatever number a
    ''' loader put here (1, -1 or 0) is written back as is.
    ''' </summary>
    Private bUseCheck21 As Integer = 0
    Private strCheck21URL As String = ""
    Private strCheck21UserName As String = ""
    Private strCheck21Password As String = ""
    Private strCurrentVersion As String = ""
    Private lngDaysLeft As Long = 0
    ''' <summary>
    ''' An Integer that is written into the SQL text unchanged.
    ''' </summary>
    Private bDummyMode As Integer
    Private strReceiptNote As String = ""
    ''' <summary>
    ''' Persisted to the Corporate column as 1 or 0. GetCorporateLocation selects rows where
    ''' Corporate = 1.
    ''' </summary>
    Private bIsCorporate As Boolean = False
    Private strRentalCode As String = ""
    ''' <summary>
    ''' Default 0 maps to MelvaLorVersions.Full.
    ''' </summary>
    Private intMelvaLorVersion As Integer
    Private strAddParams As String = ""
    Public Property FinCENTIN As String = ""
    Public Property FinCENTCC As String = ""
    ''' <summary>
    ''' Holds the last Image given to the CompanyLogo setter. The getter does not read it; it
    ''' decodes binCompanyLogoArray instead.
    ''' </summary>
    Private binCompanyLogo As System.Drawing.Image
    ''' <summary>
    ''' JPEG bytes of the logo. This is the only logo form that AddCompanyLogo stores and that the
    ''' loaders fill in.
    ''' </summary>
    Private binCompanyLogoArray() As Byte
   
    ''' <summary>
    ''' Lets a caller attach or replace the helper after parameterless construction. Set it before
    ''' calling any database method.
    ''' </summary>
    Public Property DataConnection() As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal value As PeldaLin.PeldaLinHelper)
            data = value
        End Set
    End Property

    Public Property CheckGuardMode() As ZaldaLia.Location.CheckGuardModes
        Get
            Return eCheckGuardMode
        End Get
        Set(ByVal value As ZaldaLia.Location.CheckGuardModes)
            eCheckGuardMode = value
        End Set
    End Property

    Public Property UseCheckGuard() As Boolean
        Get
            Return bUseCheckGuard
        End Get
        Set(ByVal value As Boolean)
            ' A non-zero column value assigned here arrives as True.
            bUseCheckGuard = value
        End Set
    End Property

    Public Property DrawerCount() As Integer
        Get
            Return intDrawerCount
        End Get
        Set(ByVal value As Integer)
            intDrawerCount = value
        End Set
    End Property

    Public Property ComputerID() As String
        Get
            Return strComputerID
        End Get
        Set(ByVal value As String)
            strComputerID = value
        End Set
    End Property

    Public Property BumpCode() As Long
        Get
            Return lngBumpCode
        End Get
        Set(ByVal value As Long)
            lngBumpCode = value
        End Set
    End Property

    Public Property RegistrationKey() As String
        Get
            Return strRegKey
        End Get
        Set(ByVal value As String)
            strRegKey = value
        End Set
    End Property

    Public Property RegistrationCode() As String
        Get
            Return strRegCode
        End Get
        Set(ByVal value As String)
            strRegCode = value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return strAccountNumber
        End Get
        Set(ByVal value As String)
            strAccountNumber = value
        End Set
    End Property

    Public Property FEIN() As String
        Get
            Return strFEIN
        End Get
        Set(ByVal value As String)
            strFEIN = value
        End Set
    End Property

    Public Property sEIN() As String
        Get
            Return strSEIN
        End Get
        Set(ByVal value As String)
            strSEIN = value
        End Set
    End Property

    Public Property PermitNumber() As String
        Get
            Return strPermitNo
        End Get
        Set(ByVal value As String)
            strPermitNo = value
        End Set
    End Property

    Public Property BusinessType() As BusinessTypes
        Get
            Return eBusinessType
        End Get
        Set(ByVal value As BusinessTypes)
            eBusinessType = value
        End Set
    End Property

    Public Property DBA() As String
        Get
            Return strDBA
        End Get
        Set(ByVal value As String)
            strDBA = value
        End Set
    End Property

    Public Property BankRoutingNo() As String
        Get
            Return strBankRoutingNo
        End Get
        Set(ByVal value As String)
            strBankRoutingNo = value
        End Set
    End Property

    Public Property BankAcctNo() As String
        Get
            Return strBankAcctNo
        End Get
        Set(ByVal value As String)
            strBankAcctNo = value
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return strBankName
        End Get
        Set(ByVal value As String)
            strBankName = value
        End Set
    End Property


    Public Property BankAddress() As String
        Get
            Return strBankAddress
        End Get
        Set(ByVal value As String)
            strBankAddress = value
        End Set
    End Property

    Public Property BankCity() As String
        Get
            Return strBankCity
        End Get
        Set(ByVal value As String)
            strBankCity = value
        End Set
    End Property

    Public Property BankState() As String
        Get
            Return Me.strBankState
        End Get
        Set(ByVal value As String)
            strBankState = value
        End Set
    End Property

    Public Property BankZip() As String
        Get
            Return strBankZip
        End Get
        Set(ByVal value As String)
            strBankZip = value
        End Set
    End Property

    Public Property CurrentVersion() As String
        Get
            Return strCurrentVersion
        End Get
        Set(ByVal value As String)
            strCurrentVersion = value
        End Set
    End Property

    Public Property DaysLeft() As Long
        Get
            Return lngDaysLeft
        End Get
        Set(ByVal value As Long)
            lngDaysLeft = value
        End Set
    End Property

    Public Property ReceiptNotes() As String
        Get
            Return strReceiptNote
        End Get
        Set(ByVal value As String)
            strReceiptNote = value
        End Set
    End Property

    ''' <summary>
    ''' Integer-typed flag. GetLocations copies the raw column value, while GetLocation and
    ''' GetCorporateLocation convert it to -1 or 0.
    ''' </summary>
    Public Property UseCheck21() As Integer
        Get
            Return bUseCheck21
        End Get
        Set(ByVal value As Integer)
            bUseCheck21 = value
        End Set
    End Property

    Public Property Check21URL() As String
        Get
            Return strCheck21URL
        End Get
        Set(ByVal value As String)
            strCheck21URL = value
        End Set
    End Property
    Public Property Check21UserName() As String
        Get
            Return strCheck21UserName
        End Get
        Set(ByVal value As String)
            strCheck21UserName = value
        End Set
    End Property
    Public Property Check21Password() As String
        Get
            Return strCheck21Password
        End Get
        Set(ByVal value As String)
            strCheck21Password = value
        End Set
    End Property

    ''' <summary>
    ''' Round-tripped through the Check21BatchNo and Check21ItemNo columns. Nothing in this class
    ''' changes their values.
    ''' </summary>
    Public Property Check21BatchNumber As Integer = 0
    Public Property Check21ItemNumber As Integer = 0
    ''' <summary>
    ''' Defaults to True. Like Check21TestMode, it is written as 1 or 0 through Math.Abs(CInt(...)).
    ''' </summary>
    Public Property IncludeC21Compliancy As Boolean = True
    Public Property Check21TestMode As Boolean = False


    Public Property DummyMode() As Integer
        Get
            Return bDummyMode
        End Get
        Set(ByVal value As Integer)
            bDummyMode = value
        End Set
    End Property

    Public Property IsCorporate() As Boolean
        Get
            Return bIsCorporate
        End Get
        Set(ByVal value As Boolean)
            bIsCorporate = value
        End Set
    End Property

    Public Property RentalCode() As String
        Get
            Return strRentalCode
        End Get
        Set(ByVal value As String)
            strRentalCode = value
        End Set
    End Property

    Public Property MelvaLorVersion() As MelvaLorVersions
        Get
            ' CType does not check the range, so a stored integer other than 0 or 1 comes back as
            ' an unnamed MelvaLorVersions value.
            Return CType(intMelvaLorVersion, MelvaLorVersions)
        End Get
        Set(ByVal value As MelvaLorVersions)
            intMelvaLorVersion = value
        End Set
    End Property

    Public Property AddParams() As String
        Get
            Return strAddParams
        End Get
        Set(ByVal value As String)
            strAddParams = value
        End Set
    End Property


    ''' <summary>
    ''' Decodes binCompanyLogoArray on every read, so each call returns a new Image. When the array
    ''' is Nothing or cannot be decoded, GetPicture returns Nothing.
    ''' </summary>
    Public Property CompanyLogo() As Image
        Get
            Try
                Return GetPicture(binCompanyLogoArray)
            Catch ex As Exception
                Throw (ex)
            End Try
        End Get
        Set(ByVal value As Image)
            Try
                ' A non-Nothing image is serialized into the byte array that AddCompanyLogo later
                ' persists. Nothing clears both fields, and on the next AddNew or Update the
                ' column is set to ''.
                If Not IsNothing(value) Then
                    Dim mStream As New System.IO.MemoryStream
                    ' The image is always re-encoded as JPEG, so a PNG or BMP logo is stored, and
                    ' later read back, as JPEG data.
                    value.Save(mStream, System.Drawing.Imaging.ImageFormat.Jpeg)
                    ' ToArray copies the stream contents, so the array stays valid after the
                    ' stream is closed below.
                    binCompanyLogoArray = mStream.ToArray()
                    binCompanyLogo = value
                    mStream.Flush()
                    mStream.Close()
                Else
                    binCompanyLogoArray = Nothing
                    binCompanyLogo = Nothing
                End If
            Catch ex As Exception
                Throw (ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns True when at least one Location row has the given LocationID.
    ''' </summary>
    Public Function LocationExists(ByVal LocationID As String) As Boolean
        Dim ds As DataSet
        Dim strSQL As String
        Try
            ds = New DataSet

            strSQL = "SELECT * FROM Location WHERE LocationID = '" & rq(LocationID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception When Err.Number <> 5
            Throw ex
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as AddNew(False): the row gets a fresh GUID as its LocationID.
    ''' </summary>
    Public Sub AddNew()
        Try
            Call Me.AddNew(False)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    ''' <summary>
    ''' Inserts this object as a new row. With OverrideUID True, the existing UID is reused, for
    ''' example to recreate a row under a known id. Otherwise a new GUID string is used.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Dim result As Boolean
        Dim strSQL As String
        Dim myUID As String
        Try
            myUID = System.Guid.NewGuid.ToString

            If OverrideUID = False Then
                myUID = System.Guid.NewGuid.ToString
            Else
                myUID = Me.UID
            End If
            ' Each Boolean is written as Math.Abs(CInt(x)). CInt(True) is -1 in VB, so True
            ' becomes 1 and False becomes 0. Enums go in through CInt, and the Integer flags go in
            ' unchanged. RegCode is not in the column list.
            strSQL = "INSERT INTO Location (LocationID,CompanyName,Address,City,State,Zip,Phone1,Phone2,Owner1," & _
                        "Owner2,UseCheckGuard,ServiceURL,ServiceUserName,ServicePassword,UseCheck21,Check21URL," & _
                        "Check21UserName,Check21Password,StoreNumber,DrawerCount,BumpCode,Email,DBA," & _
                        "EIN,RoutingNo,AcctNo,DummyMode,BankName,BankAddress,BankCity,BankState,BankZip,CheckGuardMode," & _
                        "SEIN,PermitNo,BusinessType,ReceiptNote,Corporate,AccountNumber,RentalCode,MelvaLorVersion,RegKey,AddParams,Check21BatchNo,Check21ItemNo,IncludeC21Compliancy,FinCENTIN,Check21TestMode,FinCenTCC) " & _
                        "VALUES('" & rq(myUID) & "','" & rq(Me.CompanyName) & "','" & rq(Me.Address1) & "','" & rq(Me.City) & "','" & rq(Me.State) & "','" & rq(Me.ZipCode) & "','" & rq(Me.Phone.PhoneNumber) & _
                            "','" & rq(Me.Fax.PhoneNumber) & "','" & rq(Me.Owner1) & "','" & rq(Me.Owner2) & "'," & Math.Abs(CInt(bUseCheckGuard)) & _
                            ",'" & rq(Me.ServiceURL) & "','" & rq(Me.ServiceUserName) & "','" & rq(Me.ServicePassword) & "'," & _
                            Me.bUseCheck21 & ",'" & rq(Me.strCheck21URL) & "','" & rq(Me.strCheck21UserName) & "','" & rq(Me.strCheck21Password) & _
                            "','" & rq(Me.StoreNumber) & "'," & Me.intDrawerCount & "," & Me.lngBumpCode & ",'" & rq(Me.Email) & "','" & rq(Me.strDBA) & _
                            "','" & rq(Me.strFEIN) & "','" & rq(Me.strBankRoutingNo) & "','" & rq(Me.strBankAcctNo) & "'," & Me.bDummyMode & _
                            ",'" & rq(Me.strBankName) & "','" & rq(Me.strBankAddress) & "','" & rq(Me.strBankCity) & "','" & rq(Me.strBankState) & _
                            "','" & rq(Me.strBankZip) & "', " & CInt(Me.eCheckGuardMode) & ", '" & rq(Me.strSEIN) & _
                            "','" & rq(Me.strPermitNo) & "'," & CInt(Me.eBusinessType) & ",'" & rq(Me.strReceiptNote) & "', " & Math.Abs(CInt(Me.bIsCorporate)) & ",'" & rq(Me.strAccountNumber) & "','" & rq(Me.strRentalCode) & "'," & Me.intMelvaLorVersion & ",'" & rq(strRegKey) & "','" & rq(strAddParams) & "'," & Me.Check21BatchNumber & "," & Me.Check21ItemNumber & "," & _
                        Math.Abs(CInt(Me.IncludeC21Compliancy)) & ",'" & rq(Me.FinCENTIN) & "'," & Math.Abs(CInt(Me.Check21TestMode)) & ",'" & rq(Me.FinCENTCC) & "')"
            result = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not result Then
                ' A False result from the helper is turned into the helper's last recorded error,
                ' which is then thrown.
                Throw data.LastDataError.GetException
            Else
                ' UID is assigned only after the insert succeeds. It must be set before
                ' AddCompanyLogo, because that statement targets WHERE LocationID = UID.
                Me.UID = myUID
                AddCompanyLogo()
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the row whose LocationID equals UID, including RegCode, which AddNew does not
    ''' write. After a successful statement, it rewrites the logo column through AddCompanyLogo.
    ''' </summary>
    Public Sub Update()

        Dim ds As DataSet
        Dim result As Boolean
        Dim strSQL As String
        Try
            ds = New DataSet
            ' The row is looked up first, and the UPDATE text is built only when a matching row
            ' exists.
            strSQL = "SELECT * FROM Location WHERE LocationID = '" & rq(Me.UID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                ' Every column except LocationID and CompanyLogo is rewritten. Booleans are
                ' written as 1/0 and enums as their integer values, in the same encoding AddNew
                ' uses.
                strSQL = "UPDATE Location SET CompanyName = '" & rq(Me.CompanyName) & "', Address = '" & rq(Me.Address1) & "', City = '" & rq(Me.City) & "', State = '" & rq(Me.State) & "', Zip = '" & rq(Me.ZipCode) & _
                    "', Phone1='" & rq(Me.Phone.PhoneNumber) & "', Phone2='" & rq(Me.Fax.PhoneNumber) & "', Owner1='" & rq(Me.Owner1) & "', Owner2='" & rq(Me.Owner2) & _
                    "', UseCheckGuard = " & Math.Abs(CInt(Me.bUseCheckGuard)) & ", ServiceURL='" & rq(Me.ServiceURL) & "', ServiceUserName='" & rq(Me.ServiceUserName) & _
                    "', ServicePassword='" & rq(Me.ServicePassword) & "', UseCheck21 = " & Me.bUseCheck21 & ", Check21URL='" & rq(Me.strCheck21URL) & "', " & _
                    "Check21UserName='" & rq(Me.strCheck21UserName) & "', Check21Password='" & rq(Me.strCheck21Password) & "', StoreNumber='" & rq(Me.StoreNumber) & "', DrawerCount=" & Me.intDrawerCount & ", " & _
                    "BumpCode=" & Me.lngBumpCode & ", RegCode='" & rq(Me.strRegCode) & "', RegKey='" & rq(Me.strRegKey) & "', Email='" & rq(Me.Email) & "', DBA='" & rq(Me.strDBA) & _
                    "', EIN='" & rq(Me.strFEIN) & "', RoutingNo='" & rq(Me.strBankRoutingNo) & "', AcctNo='" & rq(Me.strBankAcctNo) & "', DummyMode=" & Me.bDummyMode & _
                    ",BankName='" & rq(Me.strBankName) & "',BankAddress='" & rq(Me.strBankAddress) & "',BankCity='" & rq(Me.strBankCity) & "',BankState='" & rq(Me.strBankState) & _
                    "',BankZip='" & rq(Me.strBankZip) & "',CheckGuardMode=" & CInt(Me.eCheckGuardMode) & ",SEIN='" & rq(Me.strSEIN) & "',PermitNo='" & rq(Me.strPermitNo) & _
                    "',BusinessType=" & CInt(Me.eBusinessType) & ",ReceiptNote='" & rq(Me.strReceiptNote) & "', Corporate = " & Math.Abs(CInt(Me.bIsCorporate)) & ", AccountNumber = '" & rq(Me.strAccountNumber) & "', RentalCode = '" & rq(Me.strRentalCode) & "', MelvaLorVersion = " & Me.intMelvaLorVersion & ", AddParams = '" & rq(Me.strAddParams) & "', Check21BatchNo = " & Me.Check21BatchNumber & ", Check21ItemNo = " & Me.Check21ItemNumber & _
                    ", IncludeC21Compliancy = " & Math.Abs(CInt(Me.IncludeC21Compliancy)) & ", FinCENTIN = '" & rq(Me.FinCENTIN) & "', FinCENTCC = '" & rq(Me.FinCENTCC) & "', Check21TestMode = " & Math.Abs(CInt(Me.Check21TestMode)) & _
                    " WHERE LocationID = '" & rq(Me.UID) & "'"
            End If
            result = data.ExecuteNonQuery(data.GetConnectionString, strSQL)

            If Not result Then
                Throw data.LastDataError.GetException
            Else
                AddCompanyLogo()
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row keyed by UID. The in-memory object keeps all its values, so calling
    ''' AddNew(True) afterwards would insert it again under the same id.
    ''' </summary>
    Public Sub Delete()
        Try
            Dim result As Boolean
            Dim strSQL As String
            strSQL = "DELETE FROM Location WHERE LocationID = '" & rq(Me.UID) & "'"
            result = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not result Then
                Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every Location row, ordered by DateCreated, into new Location objects. An empty table
    ''' gives a zero-length array.
    ''' </summary>
    Public Function GetLocations() As Location()
        Dim ds As DataSet
        Dim strSQL As String
        Dim I As Integer
        Dim Locations() As Location
        Try
            ds = New DataSet
            strSQL = "SELECT * FROM Location ORDER BY DateCreated"
            I = 0
            ' ReDim to -1 creates a zero-length array, so callers receive an empty array rather
            ' than Nothing when there are no rows.
            ReDim Locations(-1)
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                ReDim Locations(ds.Tables(0).Rows.Count - 1)
                For I = 0 To ds.Tables(0).Rows.Count - 1
                    ' Each location shares this object's PeldaLinHelper instance.
                    Locations(I) = New Location(data)
                    ' Each assignment converts the column value by late binding. A DBNull in a
                    ' string, number or CompanyLogo column raises a cast exception, which is
                    ' rethrown, so one such row fails the whole call.
                    Locations(I).UID = ds.Tables(0).Rows(I)("LocationID")
                    Locations(I).StoreNumber = ds.Tables(0).Rows(I)("StoreNumber")
                    Locations(I).CompanyName = ds.Tables(0).Rows(I)("CompanyName")
                    Locations(I).Address1 = ds.Tables(0).Rows(I)("Address")
                    Locations(I).City = ds.Tables(0).Rows(I)("City")
                    Locations(I).State = ds.Tables(0).Rows(I)("State")
                    Locations(I).ZipCode = ds.Tables(0).Rows(I)("Zip")
                    Locations(I).Phone.PhoneNumber = ds.Tables(0).Rows(I)("Phone1")
                    Locations(I).Fax.PhoneNumber = ds.Tables(0).Rows(I)("Phone2")
                    Locations(I).Owner1 = ds.Tables(0).Rows(I)("Owner1")
                    Locations(I).Owner2 = ds.Tables(0).Rows(I)("Owner2")
                    Locations(I).Email = ds.Tables(0).Rows(I)("Email")
                    Locations(I).DBA = ds.Tables(0).Rows(I)("DBA")
                    Locations(I).FEIN = ds.Tables(0).Rows(I)("EIN")
                    Locations(I).sEIN = ds.Tables(0).Rows(I)("SEIN")
                    Locations(I).PermitNumber = ds.Tables(0).Rows(I)("PermitNo")
                    Locations(I).BusinessType = ds.Tables(0).Rows(I)("BusinessType")
                    Locations(I).BankRoutingNo = ds.Tables(0).Rows(I)("RoutingNo")
                    Locations(I).BankAcctNo = ds.Tables(0).Rows(I)("AcctNo")
                    ' The existing comment on the UseCheckGuard setter covers how the stored
                    ' column value becomes a Boolean here.
                    Locations(I).UseCheckGuard = ds.Tables(0).Rows(I)("UseCheckGuard")
                    Locations(I).ServiceURL = ds.Tables(0).Rows(I)("ServiceURL")
                    Locations(I).ServiceUserName = ds.Tables(0).Rows(I)("ServiceUserName")
                    Locations(I).ServicePassword = ds.Tables(0).Rows(I)("ServicePassword")
                    ' Any nonzero CheckGuardMode column value loads as RealTime; zero loads as
                    ' Cached.
                    If CBool(ds.Tables(0).Rows(I)("CheckGuardMode")) Then
                        Locations(I).CheckGuardMode = CheckGuardModes.RealTime
                    Else
                        Locations(I).CheckGuardMode = CheckGuardModes.Cached
                    End If
                    ' The raw column value is kept here. The single-row loaders apply
                    ' CInt(CBool(...)) instead, so a stored 1 loads as 1 here but as -1 from
                    ' GetLocation.
                    Locations(I).UseCheck21 = ds.Tables(0).Rows(I)("UseCheck21")
                    Locations(I).Check21URL = ds.Tables(0).Rows(I)("Check21URL")
                    Locations(I).Check21UserName = ds.Tables(0).Rows(I)("Check21UserName")
                    Locations(I).Check21Password = ds.Tables(0).Rows(I)("Check21Password")
                    Locations(I).Check21BatchNumber = ds.Tables(0).Rows(I)("Check21BatchNo")
                    Locations(I).Check21ItemNumber = ds.Tables(0).Rows(I)("Check21ItemNo")
                    Locations(I).IncludeC21Compliancy = ds.Tables(0).Rows(I)("IncludeC21Compliancy")
                    Locations(I).Check21TestMode = ds.Tables(0).Rows(I)("Check21TestMode")
                    Locations(I).DrawerCount = ds.Tables(0).Rows(I)("DrawerCount")
                    Locations(I).BumpCode = ds.Tables(0).Rows(I)("BumpCode")
                    Locations(I).RegistrationCode = ds.Tables(0).Rows(I)("RegCode")
                    Locations(I).RegistrationKey = ds.Tables(0).Rows(I)("RegKey")
                    Locations(I).AccountNumber = ds.Tables(0).Rows(I)("AccountNumber")
                    Locations(I).DummyMode = ds.Tables(0).Rows(I)("DummyMode")
                    Locations(I).BankName = ds.Tables(0).Rows(I)("BankName")
                    Locations(I).BankAddress = ds.Tables(0).Rows(I)("BankAddress")
                    Locations(I).BankCity = ds.Tables(0).Rows(I)("BankCity")
                    Locations(I).BankState = ds.Tables(0).Rows(I)("BankState")
                    Locations(I).BankZip = ds.Tables(0).Rows(I)("BankZip")
                    Locations(I).ReceiptNotes = ds.Tables(0).Rows(I)("ReceiptNote")
                    Locations(I).IsCorporate = ds.Tables(0).Rows(I)("Corporate")
                    Locations(I).RentalCode = ds.Tables(0).Rows(I)("RentalCode")
                    Locations(I).MelvaLorVersion = ds.Tables(0).Rows(I)("MelvaLorVersion")
                    Locations(I).AddParams = ds.Tables(0).Rows(I)("AddParams")
                    ' The logo bytes are copied without being decoded. The private field is
                    ' reachable because the target object is the same class.
                    Locations(I).binCompanyLogoArray = ds.Tables(0).Rows(I)("CompanyLogo")
                    Locations(I).FinCENTIN = ds.Tables(0).Rows(I)("FinCENTIN")
                    Locations(I).FinCENTCC = ds.Tables(0).Rows(I)("FinCENTCC")
                Next
                Return Locations
            Else
                Return Locations
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given LocationID into a new Location that shares data. It returns
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function GetLocation(ByVal UID As String) As Location

        Dim ds As DataSet
        Dim strSQL As String

        Try
            ds = New DataSet
            strSQL = "SELECT * FROM Location WHERE LocationID = '" & rq(UID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Dim L As New Location(data)
                L.UID = ds.Tables(0).Rows(0)("LocationID")
                L.StoreNumber = ds.Tables(0).Rows(0)("StoreNumber")
                L.CompanyName = ds.Tables(0).Rows(0)("CompanyName")
                L.Address1 = ds.Tables(0).Rows(0)("Address")
                L.City = ds.Tables(0).Rows(0)("City")
                L.State = ds.Tables(0).Rows(0)("State")
                L.ZipCode = ds.Tables(0).Rows(0)("Zip")
                L.Phone.PhoneNumber = ds.Tables(0).Rows(0)("Phone1")
                L.Fax.PhoneNumber = ds.Tables(0).Rows(0)("Phone2")
                L.Owner1 = ds.Tables(0).Rows(0)("Owner1")
                L.Owner2 = ds.Tables(0).Rows(0)("Owner2")
                L.Email = ds.Tables(0).Rows(0)("Email")
                L.DBA = ds.Tables(0).Rows(0)("DBA")
                L.FEIN = ds.Tables(0).Rows(0)("EIN")
                L.sEIN = ds.Tables(0).Rows(0)("SEIN")
                L.PermitNumber = ds.Tables(0).Rows(0)("PermitNo")
                L.BusinessType = ds.Tables(0).Rows(0)("BusinessType")
                L.BankRoutingNo = ds.Tables(0).Rows(0)("RoutingNo")
                L.BankAcctNo = ds.Tables(0).Rows(0)("AcctNo")
                L.UseCheckGuard = ds.Tables(0).Rows(0)("UseCheckGuard")
                L.ServiceURL = ds.Tables(0).Rows(0)("ServiceURL")
                L.ServiceUserName = ds.Tables(0).Rows(0)("ServiceUserName")
                L.ServicePassword = ds.Tables(0).Rows(0)("ServicePassword")
                If CBool(ds.Tables(0).Rows(0)("CheckGuardMode")) Then
                    L.CheckGuardMode = CheckGuardModes.RealTime
                Else
                    L.CheckGuardMode = CheckGuardModes.Cached
                End If

                ' CInt(CBool(x)) gives -1 for any nonzero column and 0 for zero. For example, a
                ' stored 1 becomes -1, and the next Update writes -1 back.
                L.UseCheck21 = CInt(CBool(ds.Tables(0).Rows(0)("UseCheck21")))
                L.Check21URL = ds.Tables(0).Rows(0)("Check21URL")
                L.Check21UserName = ds.Tables(0).Rows(0)("Check21UserName")
                L.Check21Password = ds.Tables(0).Rows(0)("Check21Password")
                L.Check21BatchNumber = ds.Tables(0).Rows(0)("Check21BatchNo")
                L.Check21ItemNumber = ds.Tables(0).Rows(0)("Check21ItemNo")
                L.IncludeC21Compliancy = ds.Tables(0).Rows(0)("IncludeC21Compliancy")
                L.Check21TestMode = ds.Tables(0).Rows(0)("Check21TestMode")
                L.DrawerCount = ds.Tables(0).Rows(0)("DrawerCount")
                L.BumpCode = ds.Tables(0).Rows(0)("BumpCode")
                L.RegistrationKey = ds.Tables(0).Rows(0)("RegKey")
                L.RegistrationCode = ds.Tables(0).Rows(0)("RegCode")
                L.AccountNumber = ds.Tables(0).Rows(0)("AccountNumber")
                L.DummyMode = ds.Tables(0).Rows(0)("DummyMode")
                L.BankName = ds.Tables(0).Rows(0)("BankName")
                L.BankAddress = ds.Tables(0).Rows(0)("BankAddress")
                L.BankCity = ds.Tables(0).Rows(0)("BankCity")
                L.BankState = ds.Tables(0).Rows(0)("BankState")
                L.BankZip = ds.Tables(0).Rows(0)("BankZip")
                L.ReceiptNotes = ds.Tables(0).Rows(0)("ReceiptNote")
                L.IsCorporate = ds.Tables(0).Rows(0)("Corporate")
                L.RentalCode = ds.Tables(0).Rows(0)("RentalCode")
                L.MelvaLorVersion = ds.Tables(0).Rows(0)("MelvaLorVersion")
                L.AddParams = ds.Tables(0).Rows(0)("AddParams")
                ' As in GetLocations, a DBNull logo column raises a cast exception rather than
                ' leaving the array Nothing.
                L.binCompanyLogoArray = ds.Tables(0).Rows(0)("CompanyLogo")
                L.FinCENTIN = ds.Tables(0).Rows(0)("FinCENTIN")
                L.FinCENTCC = ds.Tables(0).Rows(0)("FinCENTCC")
                Return L
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function




    ''' <summary>
    ''' Returns the first row with Corporate = 1, or Nothing when there is none. With no ORDER BY,
    ''' the database decides which row comes first when several match.
    ''' </summary>
    Public Function GetCorporateLocation() As Location

        Dim ds As DataSet
        Dim strSQL As String
        Try
            ds = New DataSet
            ' Matches the 1 that AddNew and Update write for IsCorporate = True through
            ' Math.Abs(CInt(True)).
            strSQL = "SELECT * FROM Location WHERE Corporate = 1"
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If ds.Tables(0).Rows.Count > 0 Then
                Dim L As New Location(data)
                L.UID = ds.Tables(0).Rows(0)("LocationID")
                L.StoreNumber = ds.Tables(0).Rows(0)("StoreNumber")
                L.CompanyName = ds.Tables(0).Rows(0)("CompanyName")
                L.Address1 = ds.Tables(0).Rows(0)("Address")
                L.City = ds.Tables(0).Rows(0)("City")
                L.State = ds.Tables(0).Rows(0)("State")
                L.ZipCode = ds.Tables(0).Rows(0)("Zip")
                L.Phone.PhoneNumber = ds.Tables(0).Rows(0)("Phone1")
                L.Fax.PhoneNumber = ds.Tables(0).Rows(0)("Phone2")
                L.Owner1 = ds.Tables(0).Rows(0)("Owner1")
                L.Owner2 = ds.Tables(0).Rows(0)("Owner2")
                L.Email = ds.Tables(0).Rows(0)("Email")
                L.DBA = ds.Tables(0).Rows(0)("DBA")
                L.FEIN = ds.Tables(0).Rows(0)("EIN")
                L.sEIN = ds.Tables(0).Rows(0)("SEIN")
                L.PermitNumber = ds.Tables(0).Rows(0)("PermitNo")
                L.BusinessType = ds.Tables(0).Rows(0)("BusinessType")
                L.BankRoutingNo = ds.Tables(0).Rows(0)("RoutingNo")
                L.BankAcctNo = ds.Tables(0).Rows(0)("AcctNo")
                L.UseCheckGuard = ds.Tables(0).Rows(0)("UseCheckGuard")
                L.ServiceURL = ds.Tables(0).Rows(0)("ServiceURL")
                L.ServiceUserName = ds.Tables(0).Rows(0)("ServiceUserName")
                L.ServicePassword = ds.Tables(0).Rows(0)("ServicePassword")
                If CBool(ds.Tables(0).Rows(0)("CheckGuardMode")) Then
                    L.CheckGuardMode = CheckGuardModes.RealTime
                Else
                    L.CheckGuardMode = CheckGuardModes.Cached
                End If
                L.UseCheck21 = CInt(CBool(ds.Tables(0).Rows(0)("UseCheck21")))
                L.Check21URL = ds.Tables(0).Rows(0)("Check21URL")
                L.Check21UserName = ds.Tables(0).Rows(0)("Check21UserName")
                L.Check21Password = ds.Tables(0).Rows(0)("Check21Password")
                L.Check21BatchNumber = ds.Tables(0).Rows(0)("Check21BatchNo")
                L.Check21ItemNumber = ds.Tables(0).Rows(0)("Check21ItemNo")
                L.IncludeC21Compliancy = ds.Tables(0).Rows(0)("IncludeC21Compliancy")
                L.Check21TestMode = ds.Tables(0).Rows(0)("Check21TestMode")
                L.DrawerCount = ds.Tables(0).Rows(0)("DrawerCount")
                L.BumpCode = ds.Tables(0).Rows(0)("BumpCode")
                L.RegistrationKey = ds.Tables(0).Rows(0)("RegKey")
                L.RegistrationCode = ds.Tables(0).Rows(0)("RegCode")
                L.AccountNumber = ds.Tables(0).Rows(0)("AccountNumber")
                L.DummyMode = ds.Tables(0).Rows(0)("DummyMode")
                L.BankName = ds.Tables(0).Rows(0)("BankName")
                L.BankAddress = ds.Tables(0).Rows(0)("BankAddress")
                L.BankCity = ds.Tables(0).Rows(0)("BankCity")
                L.BankState = ds.Tables(0).Rows(0)("BankState")
                L.BankZip = ds.Tables(0).Rows(0)("BankZip")
                L.ReceiptNotes = ds.Tables(0).Rows(0)("ReceiptNote")
                L.IsCorporate = ds.Tables(0).Rows(0)("Corporate")
                L.RentalCode = ds.Tables(0).Rows(0)("RentalCode")
                L.MelvaLorVersion = ds.Tables(0).Rows(0)("MelvaLorVersion")
                L.AddParams = ds.Tables(0).Rows(0)("AddParams")
                L.binCompanyLogoArray = ds.Tables(0).Rows(0)("CompanyLogo")
                L.FinCENTIN = ds.Tables(0).Rows(0)("FinCENTIN")
                L.FinCENTCC = ds.Tables(0).Rows(0)("FinCENTCC")

                Return L
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Decodes stored bytes into an Image. Any failure, including bytes that are not a valid image,
    ''' returns Nothing instead of throwing.
    ''' </summary>
    Private Function GetPicture(ByVal PictureData() As Byte) As Image
        Try
            Dim mStream As New System.IO.MemoryStream
            ' When PictureData is Nothing, reading its Length throws, and the Catch below returns
            ' Nothing. This is how a location without a logo reads as Nothing.
            mStream.Write(PictureData, 0, PictureData.Length)
            ' The stream is left open, as Image.FromStream needs it for as long as the image is in
            ' use.
            Return System.Drawing.Image.FromStream(mStream)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes binCompanyLogoArray to the CompanyLogo column of the row keyed by UID, so the row
    ''' must already exist. AddNew and Update call it last.
    ''' </summary>
    Private Sub AddCompanyLogo()
        Dim result As Boolean
        Try
            ' Three cases. Nothing sets the column to ''. A zero-length array runs no statement,
            ' so the column keeps its previous content. Non-empty bytes are written through the
            ' @PICTURE parameter.
            If Not IsNothing(binCompanyLogoArray) Then
                If binCompanyLogoArray.Length > 0 Then
                    ' The bytes travel as the @PICTURE parameter through ExecuteBinaryInsert
                    ' instead of being concatenated into the SQL text.
                    result = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Location SET CompanyLogo = @PICTURE WHERE LocationID = '" & rq(Me.UID) & "'", "@PICTURE", binCompanyLogoArray)
                    If Not result Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                ' A cleared logo is stored as an empty string, not as NULL.
                result = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Location SET CompanyLogo = '' WHERE LocationID = '" & rq(Me.UID) & "'")
                If Not result Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    ''' <summary>
    ''' Leaves data as Nothing. Assign DataConnection before using any database method.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The given PeldaLinHelper is shared, not copied, and is also handed to every Location that this
    ''' instance loads.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        ' Stores the helper reference. GetLocations, GetLocation and GetCorporateLocation hand the
        ' same reference to every Location they create.
        MyBase.New()
        Me.data = DataObject
    End Sub

End Class
