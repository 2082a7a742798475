Option Strict On
Imports PeldaLin

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports MelvaLor.ErrorHandler


<Serializable(), _
 ClassInterface(ClassInterfaceType.AutoDual), _
 Guid("B35509A1-08C9-4fa9-BCAE-ED8D5BE54040")> Public Class SystemOptions

    ''' <summary>
    ''' Stored in the SuperimposeSide column as its integer value, so Front is written as 0 and Back
    ''' as 1.
    ''' </summary>
    Public Enum SuperimposeSides
        Front = 0
        Back = 1
    End Enum

    ''' <summary>
    ''' Set once by the constructor and used again by Update, so an instance always writes through
    ''' the same helper it was loaded from.
    ''' </summary>
    Private data As PeldaLinHelper


    ''' <summary>
    ''' These initializers are the values an instance keeps when the table has no row; when a row
    ''' exists the constructor overwrites them with the stored columns.
    ''' </summary>
    Private dblCTRMin As Double = 3000
    Private dblIRSMin As Double = 10000
    Private dblMaxAmount As Double = 0.0
    Private bWarnOnSEQ As Boolean = False
    ''' <summary>
    ''' Saved and loaded through Convert.ToInt16, so only values from -32768 to 32767 survive a
    ''' round trip.
    ''' </summary>
    Private intSEQCount As Integer = 1
    Private bWarnOnDUP As Boolean = True
    Private bWarnOnExpiredID As Boolean = True
    Private strReceiptNote As String = ""
    Private intAutoClearDays As Integer = 0
    Private bResetTransactions As Boolean = False
    Private bAutoDetectMultiChecks As Boolean = False
    Private intAutoDetectMultiCheckDays As Integer = 7
    Private bAutoDetectMultiChecksFromCompany As Boolean = False
    Private intAutoDetectMultiCompanyCheckDays As Integer = 7

    ''' <summary>
    ''' Read and written as plain text in the LogonPassword column; no transformation is applied in
    ''' this class.
    ''' </summary>
    Private strLogonPassword As String = ""
    Private intMaxSearch As Integer = 100
    Private strMCTerminalID As String = ""
    Private strMCUserName As String = ""
    Private strMCPassword As String = ""

    ''' <summary>
    ''' Auto-properties from here on have no separate backing field, and Update and the constructor
    ''' use them directly; the initializers apply only when no row is loaded.
    ''' </summary>
    Public Property UsePrePaid As Boolean = False
    Public Property MCURL As String = ""

    Public Property UseUPCLookup As Boolean = True
    Public Property UPCURL As String = ""
    Public Property UPCUserName As String = ""
    Public Property UPCPassword As String = ""

    Public Property GetFingerprintForEachCheck As Boolean = False
    Public Property SuperimposeFingerPrintOnCheck As Boolean = False
    ''' <summary>
    ''' Defaults to Back, which Update writes as 1.
    ''' </summary>
    Public Property SuperimposeSide As SuperimposeSides = SuperimposeSides.Back
    Public Property MinimumFingerprintAmountToPrintOnCheck As Double = 1000

    Public Property BackupReminderDays As Integer = 7

    Public Property VerificationMultiplier As Double = 1

    Public Property CTRReminder As Boolean = False
    Public Property ServiceTimeout As Integer = 8000

    Public Property OnlyCheckNationalDatabases As Boolean = False
    Public Property AutoFeedDocument As Boolean = True
    Public Property PreloadData As Boolean = False
    Public Property AutoAddOnBarCodeScan As Boolean = False

    ''' <summary>
    ''' A Single, written with the invariant culture so the decimal separator is always a period,
    ''' e.g. 0.0825 becomes "0.0825".
    ''' </summary>
    Public Property DefaultSalesTaxRate As Single = 0

    Public Property DisableLoginScreen As Boolean = False

    Public Property AllowZeroDollarFees As Boolean = False

    ' on Check Maker information page
    Public Property CheckMakerResearchURL As String = ""
    Public Property CheckMakerResearchField As String = ""
    ''' <summary>
    ''' The "submit" default lasts only until a row is loaded; a stored empty string replaces it
    ''' with "".
    ''' </summary>
    Public Property CheckMakerResearchSubmit As String = "submit"
    Public Property CheckMakerResearchParams As String = ""

    Public Property MaxRecordsPerPage As Integer = 100

    Public Property AlwaysSelectOfficer As Boolean = True
    Public Property AlwaysSelectCompany As Boolean = False

    Public Property DoNotDisplayCheckImage As Boolean = False

    ''' <summary>
    ''' Update converts this with Convert.ToInt16, so values above 32767 throw OverflowException at
    ''' save time even though the property accepts any Integer.
    ''' </summary>
    Public Property SessionTimeOut As Integer = 20

    Public Property DisableOFAC As Boolean = False

    Public Property CurrencySymbol As String = "$"
    ''' <summary>
    ''' This and the following explicit properties only pass values to and from their private
    ''' fields, with no range checks; limits appear only when Update converts the values.
    ''' </summary>
    Public Property CTRMinimumAmount() As Double
        Get
            Return dblCTRMin
        End Get
        Set(ByVal Value As Double)
            dblCTRMin = Value
        End Set
    End Property

    Public Property IRSMinimumAmount() As Double
        Get
            Return dblIRSMin
        End Get
        Set(ByVal Value As Double)
            dblIRSMin = Value
        End Set
    End Property

    Public Property MaxAmount() As Double
        Get
            Return dblMaxAmount
        End Get
        Set(ByVal value As Double)
            dblMaxAmount = value
        End Set
    End Property

    Public Property MaxSearch() As Integer
        Get
            Return intMaxSearch
        End Get
        Set(ByVal Value As Integer)
            intMaxSearch = Value
        End Set
    End Property

    Public Property WarnOnSequentialCheck() As Boolean
        Get
            Return bWarnOnSEQ
        End Get
        Set(ByVal Value As Boolean)
            bWarnOnSEQ = Value
        End Set
    End Property

    ''' <summary>
    ''' Update writes this through Convert.ToInt16, so a count above 32767 makes Update throw before
    ''' anything is sent to the database.
    ''' </summary>
    Public Property SequentialCheckCount() As Integer
        Get
            Return intSEQCount
        End Get
        Set(ByVal Value As Integer)
            intSEQCount = Value
        End Set
    End Property

    Public Property WarnOnDuplicateCheck() As Boolean
        Get
            Return bWarnOnDUP
        End Get
        Set(ByVal Value As Boolean)
            bWarnOnDUP = Value
        End Set
    End Property

    Public Property WarnOnExpiredID() As Boolean
        Get
            Return bWarnOnExpiredID
        End Get
        Set(ByVal Value As Boolean)
            bWarnOnExpiredID = Value
        End Set
    End Property

    Public Property AutoDetectMultipleChecksFromSameCustomer() As Boolean
        Get
            Return bAutoDetectMultiChecks
        End Get
        Set(ByVal Value As Boolean)
            bAutoDetectMultiChecks = Value
        End Set
    End Property

    ''' <summary>
    ''' Also narrowed to Int16 in Update, while the constructor reads it with CInt.
    ''' </summary>
    Public Property AutoDetectMultiCheckDays() As Integer
        Get
            Return intAutoDetectMultiCheckDays
        End Get
        Set(ByVal Value As Integer)
            intAutoDetectMultiCheckDays = Value
        End Set
    End Property

    Public Property AutoDetectMultipleChecksFromSameCompany() As Boolean
        Get
            Return bAutoDetectMultiChecksFromCompany
        End Get
        Set(ByVal Value As Boolean)
            bAutoDetectMultiChecksFromCompany = Value
        End Set
    End Property

    Public Property AutoDetectMultiCompanyCheckDays() As Integer
        Get
            Return intAutoDetectMultiCompanyCheckDays
        End Get
        Set(ByVal Value As Integer)
            intAutoDetectMultiCompanyCheckDays = Value
        End Set
    End Property

    Public Property ReceiptNotes() As String
        Get
            Return strReceiptNote
        End Get
        Set(ByVal Value As String)
            strReceiptNote = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the day counts above, this is appended as a full Integer in Update, so its whole
    ''' Int32 range is written unchanged.
    ''' </summary>
    Public Property AutoClearDays() As Integer
        Get
            Return intAutoClearDays
        End Get
        Set(ByVal Value As Integer)
            intAutoClearDays = Value
        End Set
    End Property

    Public Property ResetTransactionsAfterDeposit() As Boolean
        Get
            Return bResetTransactions
        End Get
        Set(ByVal Value As Boolean)
            bResetTransactions = Value
        End Set
    End Property

    Public Property MCTerminalID() As String
        Get
            Return strMCTerminalID
        End Get
        Set(ByVal value As String)
            strMCTerminalID = value
        End Set
    End Property

    Public Property MCUserName() As String
        Get
            Return strMCUserName
        End Get
        Set(ByVal Value As String)
            strMCUserName = Value
        End Set
    End Property

    Public Property MCPassword() As String
        Get
            Return strMCPassword
        End Get
        Set(ByVal Value As String)
            strMCPassword = Value
        End Set
    End Property

    Public Property LogonPassword() As String
        Get
            Return strLogonPassword
        End Get
        Set(ByVal Value As String)
            strLogonPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one UPDATE statement covering every persisted option and runs it through the helper.
    ''' It has no WHERE clause, so every row in SystemOptions receives the same values. The
    ''' constructor keeps at least one row in the table. Booleans become 1 or 0 through
    ''' Convert.ToInt16.
    ''' </summary>
    Public Sub Update()
        Try
            Dim strSql As String

            ' For example, with bResetTransactions True the statement starts "UPDATE SystemOptions
            ' SET ResetTransactions = 1".
            strSql = "UPDATE SystemOptions SET " &
                     "ResetTransactions = " & Convert.ToInt16(bResetTransactions)
            strSql += ",AutoClearDays = " & intAutoClearDays
            ' Doubles use the invariant culture so the text stays a valid SQL number under any
            ' machine locale, e.g. 1234.5 becomes "1234.5" rather than "1234,5".
            strSql += ",MaxAmount = " & dblMaxAmount.ToString(CultureInfo.InvariantCulture)
            strSql += ",CTRMinimum = " & dblCTRMin.ToString(CultureInfo.InvariantCulture)
            strSql += ",CTRReminder = " & Convert.ToInt16(CTRReminder)
            strSql += ",IRSMinimum = " & dblIRSMin.ToString(CultureInfo.InvariantCulture)
            strSql += ",WarnOnSEQ = " & Convert.ToInt16(bWarnOnSEQ)
            strSql += ",WarnOnDUP = " & Convert.ToInt16(bWarnOnDUP)
            strSql += ",SEQCount = " & Convert.ToInt16(intSEQCount)
            ' Text columns are wrapped in single quotes around the result of rq; the other text
            ' options below follow the same pattern.
            strSql += ",ReceiptNote = '" & rq(strReceiptNote) & "'"
            strSql += ",AutoDetectMultiChecks = " & Convert.ToInt16(bAutoDetectMultiChecks)
            strSql += ",AutoDetectMultiCheckDays =" & Convert.ToInt16(intAutoDetectMultiCheckDays)

            ' This flag is written inside quotes, e.g. '1', as are several later flags, leaving
            ' the database to convert the text to the column's type.
            strSql += ",UsePrepaid = '" & Convert.ToInt16(UsePrePaid) & "'"
            strSql += ",MCURL = '" & rq(MCURL) & "'"
            strSql += ",MCTerminalID = '" & rq(strMCTerminalID) & "'"
            strSql += ",MCUserName = '" & rq(strMCUserName) & "'"
            strSql += ",MCPassword = '" & rq(strMCPassword) & "'"
            strSql += ",LogonPassword = '" & rq(strLogonPassword) & "'"
            strSql += ",MaxSearch=" & intMaxSearch
            strSql += ",AutoDetectMultiChecksCompany = " & Convert.ToInt16(bAutoDetectMultiChecksFromCompany)
            strSql += ",AutoDetectMultiChecksCompanyDays = " & Convert.ToInt16(intAutoDetectMultiCompanyCheckDays)

            strSql += ",WarnOnExpiredID = " & Convert.ToInt16(bWarnOnExpiredID)

            strSql += ",GetFingerprintForEachCheck = " & Convert.ToInt16(GetFingerprintForEachCheck)
            strSql += ",SuperimposeFingerPrintOnCheck = " & Convert.ToInt16(SuperimposeFingerPrintOnCheck)
            ' With the default of 1000 this appends "MinimumFingerprintAmountToPrintOnCheck =
            ' 1000".
            strSql += ",MinimumFingerprintAmountToPrintOnCheck = " & MinimumFingerprintAmountToPrintOnCheck.ToString(CultureInfo.InvariantCulture)

            strSql += ",BackupReminderDays = " & Convert.ToInt16(BackupReminderDays)

            strSql += ",VerificationMultiplier = " & VerificationMultiplier.ToString(CultureInfo.InvariantCulture)

            ' The default 8000 is written as "8000"; the constructor reverses this with CDbl then
            ' CInt.
            strSql += ",ServiceTimeout = " & Convert.ToDouble(ServiceTimeout).ToString(CultureInfo.InvariantCulture)

            strSql += ",OnlyCheckNationalDatabases = " & Convert.ToInt16(OnlyCheckNationalDatabases)
            ' The enum widens to its integer value, so Back is written as 1 and Front as 0.
            strSql += ",SuperimposeSide = " & Convert.ToInt16(SuperimposeSide)

            strSql += ",AutoFeedDocument = " & Convert.ToInt16(AutoFeedDocument)
            strSql += ",PreloadData = " & Convert.ToInt16(PreloadData)
            strSql += ",AutoAddOnBarCodeScan = " & Convert.ToInt16(AutoAddOnBarCodeScan)
            strSql += ",DefaultSalesTaxRate = " & DefaultSalesTaxRate.ToString(CultureInfo.InvariantCulture)
            strSql += ",DisableLoginScreen = " & Convert.ToInt16(DisableLoginScreen)
            strSql += ",CheckMakerResearchURL = '" & rq(CheckMakerResearchURL) & "'"
            strSql += ",CheckMakerResearchField = '" & rq(CheckMakerResearchField) & "'"
            strSql += ",CheckMakerResearchSubmit = '" & rq(CheckMakerResearchSubmit) & "'"
            strSql += ",CheckMakerResearchParams = '" & rq(CheckMakerResearchParams) & "'"
            strSql += ",UseUPCLookup = '" & Convert.ToInt16(UseUPCLookup) & "'"
            strSql += ",UPCURL = '" & rq(UPCURL) & "'"
            strSql += ",UPCUserName = '" & rq(UPCUserName) & "'"
            strSql += ",UPCPassword = '" & rq(UPCPassword) & "'"
            strSql += ",AllowZeroDollarFees = '" & Convert.ToInt16(AllowZeroDollarFees) & "'"
            strSql += ",MaxRecordsPerPage = " & MaxRecordsPerPage
            strSql += ",AlwaysSelectOfficer = '" & Convert.ToInt16(AlwaysSelectOfficer) & "'"
            strSql += ",AlwaysSelectCompany = '" & Convert.ToInt16(AlwaysSelectCompany) & "'"
            strSql += ",DoNotDisplayCheckImage = '" & Convert.ToInt16(DoNotDisplayCheckImage) & "'"
            strSql += ",SessionTimeOut = '" & Convert.ToInt16(SessionTimeOut) & "'"
            strSql += ",DisableOFAC = '" & Convert.ToInt16(DisableOFAC) & "'"
            ' The N prefix makes the literal a Unicode string in SQL Server, so symbols outside
            ' the database code page are kept.
            strSql += ",CurrencySymbol = N'" & rq(CurrencySymbol) & "'"

            ' The helper reports failure by returning False instead of throwing, so its last
            ' recorded data error is turned into an exception here and the caller sees the
            ' failure.
            If Not data.ExecuteNonQuery(data.GetConnectionString(), strSql) Then Throw data.LastDataError.GetException()

        Catch ex As Exception
            ' Every failure in building or running the statement reaches the caller; nothing is
            ' swallowed or retried.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads the options from the first row returned by the SELECT. If the table is empty, it
    ''' inserts a row so a later Update has something to change. Any conversion or database failure
    ''' propagates out of the constructor.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        Try

            data = DataObject

            Dim ds As New DataSet
            Dim results As Boolean

            ' Selects every row, but only Rows(0) is read; any further rows are ignored on load
            ' and overwritten by Update.
            ds = data.ExecuteDataset(data.GetConnectionString(), "SELECT * FROM SystemOptions")

            If ds.Tables(0).Rows.Count > 0 Then
                ' Converted from the column's string form with the current culture, so a NULL
                ' column gives "" and a FormatException.
                dblCTRMin = Convert.ToDouble(ds.Tables(0).Rows(0)("CTRMinimum").ToString)
                ' CBool is applied to the raw value; a DBNull here throws InvalidCastException,
                ' which ends the constructor.
                CTRReminder = CBool(ds.Tables(0).Rows(0)("CTRReminder"))
                dblIRSMin = Convert.ToDouble(ds.Tables(0).Rows(0)("IRSMinimum").ToString)
                dblMaxAmount = Convert.ToDouble(ds.Tables(0).Rows(0)("MaxAmount").ToString)
                ' CBool on the string form accepts "True"/"False" and numeric text, so "1" gives
                ' True and "0" gives False.
                bWarnOnSEQ = CBool(ds.Tables(0).Rows(0)("WarnOnSEQ").ToString)
                ' Int16 range: a stored count above 32767 throws OverflowException during load.
                intSEQCount = Convert.ToInt16(ds.Tables(0).Rows(0)("SEQCount").ToString)
                bWarnOnDUP = CBool(ds.Tables(0).Rows(0)("WarnOnDUP").ToString)
                strReceiptNote = ds.Tables(0).Rows(0)("ReceiptNote").ToString
                intAutoClearDays = CInt(ds.Tables(0).Rows(0)("AutoClearDays").ToString)
                bResetTransactions = CBool(ds.Tables(0).Rows(0)("ResetTransactions").ToString)

                bWarnOnExpiredID = CBool(ds.Tables(0).Rows(0)("WarnOnExpiredID").ToString)

                bAutoDetectMultiChecks = CBool(ds.Tables(0).Rows(0)("AutoDetectMultiChecks").ToString)
                intAutoDetectMultiCheckDays = CInt(ds.Tables(0).Rows(0)("AutoDetectMultiCheckDays").ToString)
                ' Converted from the raw column value rather than its string, unlike the
                ' neighbouring flags; the same DBNull rule applies.
                bAutoDetectMultiChecksFromCompany = CBool(ds.Tables(0).Rows(0)("AutoDetectMultiChecksCompany"))
                intAutoDetectMultiCompanyCheckDays = CInt(ds.Tables(0).Rows(0)("AutoDetectMultiChecksCompanyDays"))
                UsePrePaid = CBool(ds.Tables(0).Rows(0)("UsePrepaid").ToString)
                MCURL = ds.Tables(0).Rows(0)("MCURL").ToString
                strMCTerminalID = ds.Tables(0).Rows(0)("MCTerminalID").ToString
                strMCUserName = ds.Tables(0).Rows(0)("MCUserName").ToString
                strMCPassword = ds.Tables(0).Rows(0)("MCPassword").ToString
                strLogonPassword = ds.Tables(0).Rows(0)("LogonPassword").ToString
                intMaxSearch = CInt(ds.Tables(0).Rows(0)("MaxSearch"))
                GetFingerprintForEachCheck = CBool(ds.Tables(0).Rows(0)("GetFingerprintForEachCheck"))
                SuperimposeFingerPrintOnCheck = CBool(ds.Tables(0).Rows(0)("SuperimposeFingerPrintOnCheck"))
                ' CType does not check enum membership, so a stored 2 loads as an undefined
                ' SuperimposeSides value instead of failing.
                SuperimposeSide = CType(ds.Tables(0).Rows(0)("SuperimposeSide"), SystemOptions.SuperimposeSides)
                MinimumFingerprintAmountToPrintOnCheck = CDbl(ds.Tables(0).Rows(0)("MinimumFingerprintAmountToPrintOnCheck"))

                BackupReminderDays = CInt(ds.Tables(0).Rows(0)("BackupReminderDays"))

                VerificationMultiplier = CDbl(ds.Tables(0).Rows(0)("VerificationMultiplier"))

                ' Going through CDbl first lets a floating or decimal column load; CInt then
                ' rounds half to even, e.g. 8000.5 becomes 8000.
                ServiceTimeout = CInt(CDbl(ds.Tables(0).Rows(0)("ServiceTimeout")))

                OnlyCheckNationalDatabases = CBool(ds.Tables(0).Rows(0)("OnlyCheckNationalDatabases"))
                AutoFeedDocument = CBool(ds.Tables(0).Rows(0)("AutoFeedDocument"))
                PreloadData = CBool(ds.Tables(0).Rows(0)("PreloadData"))
                AutoAddOnBarCodeScan = CBool(ds.Tables(0).Rows(0)("AutoAddOnBarCodeScan"))
                ' CSng narrows the stored number to single precision, so rates with many digits
                ' may lose the last ones.
                DefaultSalesTaxRate = CSng(ds.Tables(0).Rows(0)("DefaultSalesTaxRate"))

                DisableLoginScreen = CBool(ds.Tables(0).Rows(0)("DisableLoginScreen"))

                AllowZeroDollarFees = CBool(ds.Tables(0).Rows(0)("AllowZeroDollarFees"))

                CheckMakerResearchURL = ds.Tables(0).Rows(0)("CheckMakerResearchURL").ToString
                CheckMakerResearchField = ds.Tables(0).Rows(0)("CheckMakerResearchField").ToString
                CheckMakerResearchSubmit = ds.Tables(0).Rows(0)("CheckMakerResearchSubmit").ToString
                CheckMakerResearchParams = ds.Tables(0).Rows(0)("CheckMakerResearchParams").ToString

                UseUPCLookup = CBool(ds.Tables(0).Rows(0)("UseUPCLookup").ToString)
                UPCURL = ds.Tables(0).Rows(0)("UPCURL").ToString
                UPCUserName = ds.Tables(0).Rows(0)("UPCUserName").ToString
                UPCPassword = ds.Tables(0).Rows(0)("UPCPassword").ToString

                ' MaxRecordsPerPage is read with CInt and written as a full Integer, so it
                ' round-trips without narrowing.
                MaxRecordsPerPage = CInt(ds.Tables(0).Rows(0)("MaxRecordsPerPage"))

                AlwaysSelectOfficer = CBool(ds.Tables(0).Rows(0)("AlwaysSelectOfficer"))
                AlwaysSelectCompany = CBool(ds.Tables(0).Rows(0)("AlwaysSelectCompany"))

                DoNotDisplayCheckImage = CBool(ds.Tables(0).Rows(0)("DoNotDisplayCheckImage"))

                ' Loaded as Integer, but Update narrows it to Int16 when saving.
                SessionTimeOut = CInt(ds.Tables(0).Rows(0)("SessionTimeOut"))

                DisableOFAC = CBool(ds.Tables(0).Rows(0)("DisableOFAC"))

                ' Read as text and written back with an N'' literal.
                CurrencySymbol = ds.Tables(0).Rows(0)("CurrencySymbol").ToString


            Else
                ' Inserts a row holding only the current CTRMinimum (3000 by default, written as
                ' "3000"); every in-memory property keeps its initializer value.
                results = data.ExecuteNonQuery(data.GetConnectionString(), "INSERT INTO SystemOptions (CTRMinimum) VALUES(" & dblCTRMin.ToString(CultureInfo.InvariantCulture) & ")")
                ' Same failure rule as in Update: a False result is turned into the helper's last
                ' data error and thrown.
                If Not results Then Throw data.LastDataError.GetException()
            End If
        Catch ex As Exception
            ' Failures from the SELECT, the insert or any column conversion all reach the caller,
            ' and no instance is returned.
            Throw ex
        End Try
    End Sub

End Class
