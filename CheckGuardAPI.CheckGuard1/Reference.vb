' Holds the data shapes exchanged as XML: settings for a location, company and bank details,
' account status, check records, a question with its answer, and two person-detail records,
' DLDetail and SSNDetail. Each class keeps private backing fields behind public read/write
' properties that store and return values unchanged, with no validation, defaults or cross-field
' logic. XmlSerializer turns each public property into a child element named after the property,
' in the namespace given by each class's XmlTypeAttribute, and fills those properties back in when
' reading. Questions nests one Answers and Location extends TCLocationBaseHelper; otherwise the
' classes share no state and need no call order.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()>  _
Public Class Location
    Inherits TCLocationBaseHelper

    ''' <summary>
    ''' Location gathers a location's service endpoints and credentials, business and bank identity,
    ''' and status values in one object. XmlSerializer maps every public read/write property,
    ''' including RentalCode and MelvaLorVersion, which lack the remarks tag, so adding, renaming or
    ''' removing a property changes the XML this class reads and writes. On read, an element whose
    ''' name matches no property is skipped, so a renamed property comes back at its default instead
    ''' of failing. Any public read/write members inherited from TCLocationBaseHelper are serialized
    ''' along with these.
    ''' </summary>
    Private checkGuardModeField As CheckGuardModes

    ''' <summary>
    ''' UseCheckGuard is a Boolean kept beside the CheckGuardMode enum, and the two are stored
    ''' independently, so nothing here keeps them consistent. XmlSerializer writes it as true or
    ''' false and accepts true, false, 1 or 0 on read.
    ''' </summary>
    Private useCheckGuardField As Boolean

    ''' <summary>
    ''' Strings start as Nothing. XmlSerializer leaves out the element for a Nothing string and
    ''' writes an empty element for "". On read, an absent element leaves the field Nothing while an
    ''' empty one gives "", so code that must tell unset from blank has to test for both.
    ''' </summary>
    Private serviceURLField As String

    Private serviceUserNameField As String

    Private servicePasswordField As String

    ''' <summary>
    ''' DrawerCount is an Int32, so it is always written, as 0 when never set, and a reader cannot
    ''' tell an explicit 0 from an unset value.
    ''' </summary>
    Private drawerCountField As Integer

    ''' <summary>
    ''' ComputerID is free text with no format check; any string, including "", is stored as given.
    ''' </summary>
    Private computerIDField As String

    ''' <summary>
    ''' BumpCode is a Long and is written as a plain number, so leading zeros are not kept: the text
    ''' 00042 read into it becomes 42 and is written back as 42.
    ''' </summary>
    Private bumpCodeField As Long

    ''' <summary>
    ''' RegistrationCode and AccountNumber are strings, so their text passes through unchanged,
    ''' including leading zeros and letters.
    ''' </summary>
    Private registrationCodeField As String

    Private accountNumberField As String

    ''' <summary>
    ''' The XML element names are FEIN and sEIN, exactly as the property names are cased.
    ''' XmlSerializer matches names case-sensitively, so changing the case of either property breaks
    ''' reading of existing XML.
    ''' </summary>
    Private fEINField As String

    Private sEINField As String

    Private permitNumberField As String

    ''' <summary>
    ''' CheckGuardMode, BusinessType and MelvaLorVersion all start at the enum's zero value.
    ''' XmlSerializer writes an enum by member name and throws on a value that no member
    ''' defines, so an instance left with one of these unset serializes only if that enum has a
    ''' member equal to 0.
    ''' </summary>
    Private businessTypeField As BusinessTypes

    Private dBAField As String

    ''' <summary>
    ''' The Bank fields hold routing number, account number, name and address as separate strings
    ''' with no format checks. A routing number that starts with 0 keeps that digit because the
    ''' field is a String.
    ''' </summary>
    Private bankRoutingNoField As String

    Private bankAcctNoField As String

    Private bankNameField As String

    Private bankAddressField As String

    Private bankCityField As String

    Private bankStateField As String

    Private bankZipField As String

    ''' <summary>
    ''' CurrentVersion is kept as text. An ordinary string comparison orders "10" before "9", so
    ''' parse the parts into numbers when the order of versions matters.
    ''' </summary>
    Private currentVersionField As String

    ''' <summary>
    ''' DaysLeft is a Long, so negative values can be stored and are written as, for example, -3;
    ''' nothing here clamps it at zero.
    ''' </summary>
    Private daysLeftField As Long

    ''' <summary>
    ''' ReceiptNotes is free text. XmlSerializer escapes characters such as &lt; and &amp; when
    ''' writing, but a character that XML does not allow, such as U+0001, makes writing fail.
    ''' </summary>
    Private receiptNotesField As String

    ''' <summary>
    ''' UseCheck21 and DummyMode are Integers, not Booleans, so the XML carries a number such as 0
    ''' or 1. An element containing true fails to parse as Int32, and XmlSerializer then throws
    ''' InvalidOperationException for the whole document.
    ''' </summary>
    Private useCheck21Field As Integer

    ''' <summary>
    ''' Check21URL, Check21UserName and Check21Password form a second endpoint and credential set
    ''' beside ServiceURL, ServiceUserName and ServicePassword. The two sets are stored
    ''' independently, and neither is copied into the other.
    ''' </summary>
    Private check21URLField As String

    Private check21UserNameField As String

    Private check21PasswordField As String

    Private dummyModeField As Integer

    Private isCorporateField As Boolean

    Private rentalCodeField As String

    Private melvaLorVersionField As MelvaLorVersions

    '''<remarks/>
    Public Property CheckGuardMode() As CheckGuardModes
        Get
            Return Me.checkGuardModeField
        End Get
        Set
            Me.checkGuardModeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UseCheckGuard() As Boolean
        Get
            Return Me.useCheckGuardField
        End Get
        Set
            Me.useCheckGuardField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ServiceURL() As String
        Get
            Return Me.serviceURLField
        End Get
        Set
            Me.serviceURLField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ServiceUserName() As String
        Get
            Return Me.serviceUserNameField
        End Get
        Set
            Me.serviceUserNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ServicePassword() As String
        Get
            Return Me.servicePasswordField
        End Get
        Set
            Me.servicePasswordField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DrawerCount() As Integer
        Get
            Return Me.drawerCountField
        End Get
        Set
            Me.drawerCountField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ComputerID() As String
        Get
            Return Me.computerIDField
        End Get
        Set
            Me.computerIDField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BumpCode() As Long
        Get
            Return Me.bumpCodeField
        End Get
        Set
            ' The setter stores any Long without a range check, including zero and negative
            ' values.
            Me.bumpCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property RegistrationCode() As String
        Get
            Return Me.registrationCodeField
        End Get
        Set
            Me.registrationCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AccountNumber() As String
        Get
            Return Me.accountNumberField
        End Get
        Set
            Me.accountNumberField = value
        End Set
    End Property

    '''<remarks/>
    Public Property FEIN() As String
        Get
            Return Me.fEINField
        End Get
        Set
            Me.fEINField = value
        End Set
    End Property

    '''<remarks/>
    Public Property sEIN() As String
        Get
            Return Me.sEINField
        End Get
        Set
            Me.sEINField = value
        End Set
    End Property

    '''<remarks/>
    Public Property PermitNumber() As String
        Get
            Return Me.permitNumberField
        End Get
        Set
            Me.permitNumberField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BusinessType() As BusinessTypes
        Get
            Return Me.businessTypeField
        End Get
        Set
            Me.businessTypeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DBA() As String
        Get
            Return Me.dBAField
        End Get
        Set
            Me.dBAField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankRoutingNo() As String
        Get
            Return Me.bankRoutingNoField
        End Get
        Set
            Me.bankRoutingNoField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankAcctNo() As String
        Get
            Return Me.bankAcctNoField
        End Get
        Set
            Me.bankAcctNoField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankName() As String
        Get
            Return Me.bankNameField
        End Get
        Set
            Me.bankNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankAddress() As String
        Get
            Return Me.bankAddressField
        End Get
        Set
            Me.bankAddressField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankCity() As String
        Get
            Return Me.bankCityField
        End Get
        Set
            Me.bankCityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankState() As String
        Get
            Return Me.bankStateField
        End Get
        Set
            Me.bankStateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankZip() As String
        Get
            Return Me.bankZipField
        End Get
        Set
            Me.bankZipField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CurrentVersion() As String
        Get
            Return Me.currentVersionField
        End Get
        Set
            Me.currentVersionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DaysLeft() As Long
        Get
            Return Me.daysLeftField
        End Get
        Set
            Me.daysLeftField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ReceiptNotes() As String
        Get
            Return Me.receiptNotesField
        End Get
        Set
            Me.receiptNotesField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UseCheck21() As Integer
        Get
            Return Me.useCheck21Field
        End Get
        Set
            Me.useCheck21Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property Check21URL() As String
        Get
            Return Me.check21URLField
        End Get
        Set
            Me.check21URLField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Check21UserName() As String
        Get
            Return Me.check21UserNameField
        End Get
        Set
            Me.check21UserNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Check21Password() As String
        Get
            Return Me.check21PasswordField
        End Get
        Set
            Me.check21PasswordField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DummyMode() As Integer
        Get
            Return Me.dummyModeField
        End Get
        Set
            Me.dummyModeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property IsCorporate() As Boolean
        Get
            Return Me.isCorporateField
        End Get
        Set
            Me.isCorporateField = value
        End Set
    End Property

    ''' <summary>
    ''' RentalCode uses an explicit Set(value As String) parameter and field access without Me,
    ''' which behaves the same as the Me-qualified properties above. Like them, it is written as its
    ''' own RentalCode element.
    ''' </summary>
    Public Property RentalCode() As String
        Get
            Return rentalCodeField
        End Get
        Set(value As String)
            rentalCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' This property is public read/write like the rest, so it is serialized as a
    ''' MelvaLorVersion element and is subject to the enum zero-value rule noted above.
    ''' </summary>
    Public Property MelvaLorVersion() As MelvaLorVersions
        Get
            Return melvaLorVersionField
        End Get
        Set(value As MelvaLorVersions)
            melvaLorVersionField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class sInfoData
    ''' <summary>
    ''' sInfoData pairs a company block and a bank block, each led by an Exists flag. The flags are
    ''' separate Booleans that no setter updates, so CompanyExists can be False while the company
    ''' fields hold text, and code reading this object must decide which one to trust. Each block
    ''' holds three address lines plus city, state, zip, phone, fax and country as free text.
    ''' </summary>
    Private companyExistsField As Boolean

    Private companyNameField As String

    Private companyAddress1Field As String

    Private companyAddress2Field As String

    Private companyAddress3Field As String

    Private companyCityField As String

    Private companyStateField As String

    Private companyZipField As String

    Private companyPhoneField As String

    Private companyFaxField As String

    Private companyCountryField As String

    Private bankExistsField As Boolean

    Private bankNameField As String

    Private bankAddress1Field As String

    Private bankAddress2Field As String

    Private bankAddress3Field As String

    Private bankCityField As String

    Private bankStateField As String

    Private bankZipField As String

    Private bankPhoneField As String

    Private bankFaxField As String

    Private bankCountryField As String

    ''' <summary>
    ''' BankNSFCharge is a String, not a number, so an amount such as "25.00" arrives as text that
    ''' the caller must parse. Text carrying a currency symbol fails a plain Decimal.Parse.
    ''' </summary>
    Private bankNSFChargeField As String

    '''<remarks/>
    Public Property CompanyExists() As Boolean
        Get
            Return Me.companyExistsField
        End Get
        Set
            Me.companyExistsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyName() As String
        Get
            Return Me.companyNameField
        End Get
        Set
            Me.companyNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyAddress1() As String
        Get
            Return Me.companyAddress1Field
        End Get
        Set
            Me.companyAddress1Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyAddress2() As String
        Get
            Return Me.companyAddress2Field
        End Get
        Set
            Me.companyAddress2Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyAddress3() As String
        Get
            Return Me.companyAddress3Field
        End Get
        Set
            Me.companyAddress3Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyCity() As String
        Get
            Return Me.companyCityField
        End Get
        Set
            Me.companyCityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyState() As String
        Get
            Return Me.companyStateField
        End Get
        Set
            Me.companyStateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyZip() As String
        Get
            Return Me.companyZipField
        End Get
        Set
            Me.companyZipField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyPhone() As String
        Get
            Return Me.companyPhoneField
        End Get
        Set
            Me.companyPhoneField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyFax() As String
        Get
            Return Me.companyFaxField
        End Get
        Set
            Me.companyFaxField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyCountry() As String
        Get
            Return Me.companyCountryField
        End Get
        Set
            Me.companyCountryField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankExists() As Boolean
        Get
            Return Me.bankExistsField
        End Get
        Set
            Me.bankExistsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankName() As String
        Get
            Return Me.bankNameField
        End Get
        Set
            Me.bankNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankAddress1() As String
        Get
            Return Me.bankAddress1Field
        End Get
        Set
            Me.bankAddress1Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankAddress2() As String
        Get
            Return Me.bankAddress2Field
        End Get
        Set
            Me.bankAddress2Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankAddress3() As String
        Get
            Return Me.bankAddress3Field
        End Get
        Set
            Me.bankAddress3Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankCity() As String
        Get
            Return Me.bankCityField
        End Get
        Set
            Me.bankCityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankState() As String
        Get
            Return Me.bankStateField
        End Get
        Set
            Me.bankStateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankZip() As String
        Get
            Return Me.bankZipField
        End Get
        Set
            Me.bankZipField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankPhone() As String
        Get
            Return Me.bankPhoneField
        End Get
        Set
            Me.bankPhoneField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankFax() As String
        Get
            Return Me.bankFaxField
        End Get
        Set
            Me.bankFaxField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankCountry() As String
        Get
            Return Me.bankCountryField
        End Get
        Set
            Me.bankCountryField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankNSFCharge() As String
        Get
            Return Me.bankNSFChargeField
        End Get
        Set
            Me.bankNSFChargeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class sAccountStatus
    ''' <summary>
    ''' sAccountStatus holds start, expiry and last-payment dates, a balance and an account type.
    ''' Date is a value type, so an unset date is 0001-01-01 at midnight and is still written to XML
    ''' rather than left out. Compare against Date.MinValue to spot an unset date.
    ''' </summary>
    Private startDateField As Date

    ''' <summary>
    ''' ExpireDate is stored independently of StartDate, and no check keeps it later than StartDate.
    ''' </summary>
    Private expireDateField As Date

    ''' <summary>
    ''' CurrentBalance is a Double, a binary floating-point type, so an amount like 0.1 is held only
    ''' approximately. XmlSerializer writes a form that reads back to the same Double, but adding
    ''' balances can show small errors, such as 0.30000000000000004 for 0.1 + 0.2.
    ''' </summary>
    Private currentBalanceField As Double

    Private lastPayDateField As Date

    ''' <summary>
    ''' eAccountType is an enum, so an unset AccountType can be written only if that enum has a
    ''' member equal to 0, as with Location's enums.
    ''' </summary>
    Private accountTypeField As eAccountType

    '''<remarks/>
    Public Property StartDate() As Date
        Get
            Return Me.startDateField
        End Get
        Set
            Me.startDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ExpireDate() As Date
        Get
            Return Me.expireDateField
        End Get
        Set
            Me.expireDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CurrentBalance() As Double
        Get
            Return Me.currentBalanceField
        End Get
        Set
            Me.currentBalanceField = value
        End Set
    End Property

    '''<remarks/>
    Public Property LastPayDate() As Date
        Get
            Return Me.lastPayDateField
        End Get
        Set
            Me.lastPayDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AccountType() As eAccountType
        Get
            Return Me.accountTypeField
        End Get
        Set
            Me.accountTypeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class CheckRecord
    ''' <summary>
    ''' CheckRecord describes one check: its identifiers, number, date and amount, payer and bank
    ''' data, status, notes and upload flags. bUploaded and Uploaded are two separate Booleans
    ''' written as two elements. Setting one leaves the other unchanged, so readers of upload state
    ''' must use the same property that writers set.
    ''' </summary>
    Private bUploadedField As Boolean

    ''' <summary>
    ''' CheckUID, LocationID and UserID are strings, so no GUID or numeric format is enforced; any
    ''' text, including "", is kept.
    ''' </summary>
    Private checkUIDField As String

    Private locationIDField As String

    Private userIDField As String

    ''' <summary>
    ''' CheckNo is a Long, so a printed check number with leading zeros, such as 000123, is stored
    ''' and written back as 123.
    ''' </summary>
    Private checkNoField As Long

    ''' <summary>
    ''' When CheckDate is written, XmlSerializer includes the time and, for a Local-kind value, a
    ''' time-zone offset. Reading it on a machine in another zone converts it to that zone's local
    ''' time, so local midnight can come back as the previous or next day.
    ''' </summary>
    Private checkDateField As Date

    ''' <summary>
    ''' CheckAmount is a Double, so cents are approximate: 19.99 is held as the nearest binary
    ''' value. Round totals to two places before display or equality checks.
    ''' </summary>
    Private checkAmountField As Double

    Private customerNameField As String

    Private companyNameField As String

    Private accountNoField As String

    Private bankNameField As String

    Private routingNoField As String

    ''' <summary>
    ''' StatusTypes is an enum, so an unset CurrentStatus can be written only if that enum defines a
    ''' member equal to 0.
    ''' </summary>
    Private currentStatusField As StatusTypes

    Private notesField As String

    Private uploadedField As Boolean

    ''' <summary>
    ''' This DummyMode is an Integer like Location.DummyMode, but the two are separate values and
    ''' nothing here copies one into the other.
    ''' </summary>
    Private dummyModeField As Integer

    '''<remarks/>
    Public Property bUploaded() As Boolean
        Get
            Return Me.bUploadedField
        End Get
        Set
            Me.bUploadedField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CheckUID() As String
        Get
            Return Me.checkUIDField
        End Get
        Set
            Me.checkUIDField = value
        End Set
    End Property

    '''<remarks/>
    Public Property LocationID() As String
        Get
            Return Me.locationIDField
        End Get
        Set
            Me.locationIDField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UserID() As String
        Get
            Return Me.userIDField
        End Get
        Set
            Me.userIDField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CheckNo() As Long
        Get
            Return Me.checkNoField
        End Get
        Set
            Me.checkNoField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CheckDate() As Date
        Get
            Return Me.checkDateField
        End Get
        Set
            Me.checkDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CheckAmount() As Double
        Get
            Return Me.checkAmountField
        End Get
        Set
            Me.checkAmountField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CustomerName() As String
        Get
            Return Me.customerNameField
        End Get
        Set
            Me.customerNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CompanyName() As String
        Get
            Return Me.companyNameField
        End Get
        Set
            Me.companyNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AccountNo() As String
        Get
            Return Me.accountNoField
        End Get
        Set
            Me.accountNoField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BankName() As String
        Get
            Return Me.bankNameField
        End Get
        Set
            Me.bankNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property RoutingNo() As String
        Get
            Return Me.routingNoField
        End Get
        Set
            Me.routingNoField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CurrentStatus() As StatusTypes
        Get
            Return Me.currentStatusField
        End Get
        Set
            Me.currentStatusField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Notes() As String
        Get
            Return Me.notesField
        End Get
        Set
            Me.notesField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Uploaded() As Boolean
        Get
            Return Me.uploadedField
        End Get
        Set
            ' This setter writes only uploadedField; bUploadedField keeps whatever it held before.
            Me.uploadedField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DummyMode() As Integer
        Get
            Return Me.dummyModeField
        End Get
        Set
            Me.dummyModeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class Answers
    ''' <summary>
    ''' Despite its plural name, each Answers instance holds one answer: its number, its text and
    ''' whether it is correct. AnswerNumber is a plain Integer with no link to any list position.
    ''' </summary>
    Private answerNumberField As Integer

    Private answerField As String

    Private isCorrectField As Boolean

    '''<remarks/>
    Public Property AnswerNumber() As Integer
        Get
            Return Me.answerNumberField
        End Get
        Set
            Me.answerNumberField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Answer() As String
        Get
            Return Me.answerField
        End Get
        Set
            Me.answerField = value
        End Set
    End Property

    '''<remarks/>
    Public Property IsCorrect() As Boolean
        Get
            Return Me.isCorrectField
        End Get
        Set
            Me.isCorrectField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class Questions
    Private questionField As String

    ''' <summary>
    ''' answersField holds one Answers object, not a list, so each Questions is written with at most
    ''' one Answers child. The field starts as Nothing, and while it stays Nothing that element is
    ''' left out.
    ''' </summary>
    Private answersField As Answers

    '''<remarks/>
    Public Property Question() As String
        Get
            Return Me.questionField
        End Get
        Set
            Me.questionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Answers() As Answers
        Get
            Return Me.answersField
        End Get
        Set
            ' Assigning stores the reference given. One Answers object can therefore be shared by
            ' two Questions, and a change made through one shows through the other.
            Me.answersField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class DLDetail
    ''' <summary>
    ''' DLDetail holds a name split into last, first and initial, one address line, city, state, and
    ''' a ZIP split into ZipCode and ZipPlus4. Its first eight properties match SSNDetail's in name,
    ''' type and order, but the classes share no base type, so copying between them means assigning
    ''' each property.
    ''' </summary>
    Private lastNameField As String

    Private firstNameField As String

    Private initialField As String

    Private addressField As String

    Private cityField As String

    Private stateField As String

    ''' <summary>
    ''' ZipCode and ZipPlus4 are strings, so leading zeros survive: a ZIP of 02134 stays "02134",
    ''' where an Integer would hold 2134.
    ''' </summary>
    Private zipCodeField As String

    Private zipPlus4Field As String

    '''<remarks/>
    Public Property LastName() As String
        Get
            Return Me.lastNameField
        End Get
        Set
            Me.lastNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property FirstName() As String
        Get
            Return Me.firstNameField
        End Get
        Set
            Me.firstNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Initial() As String
        Get
            Return Me.initialField
        End Get
        Set
            Me.initialField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Address() As String
        Get
            Return Me.addressField
        End Get
        Set
            Me.addressField = value
        End Set
    End Property

    '''<remarks/>
    Public Property City() As String
        Get
            Return Me.cityField
        End Get
        Set
            Me.cityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property State() As String
        Get
            Return Me.stateField
        End Get
        Set
            Me.stateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ZipCode() As String
        Get
            Return Me.zipCodeField
        End Get
        Set
            Me.zipCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ZipPlus4() As String
        Get
            Return Me.zipPlus4Field
        End Get
        Set
            Me.zipPlus4Field = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 Serializable()> _
Public Class SSNDetail
    ''' <summary>
    ''' SSNDetail repeats DLDetail's eight name and address properties and adds reported and
    ''' modified dates, a phone number split into AreaCode and Phone, a birth date in three parts,
    ''' and DOBMatch.
    ''' </summary>
    Private lastNameField As String

    Private firstNameField As String

    Private initialField As String

    Private addressField As String

    Private cityField As String

    Private stateField As String

    Private zipCodeField As String

    Private zipPlus4Field As String

    ''' <summary>
    ''' ReportedDate and ModifiedDate are strings, not Dates, so whatever text arrives is kept
    ''' without parsing. Code that needs a Date must parse the text and handle empty or malformed
    ''' values itself.
    ''' </summary>
    Private reportedDateField As String

    Private modifiedDateField As String

    Private areaCodeField As String

    Private phoneField As String

    ''' <summary>
    ''' BirthMonth, BirthDay and BirthYear are separate strings, so "07" keeps its leading zero.
    ''' Building a date from "07", "04" and "1990" means parsing each part, and any part is Nothing
    ''' if its element was absent.
    ''' </summary>
    Private birthMonthField As String

    Private birthDayField As String

    Private birthYearField As String

    ''' <summary>
    ''' DOBMatch is an Integer, so it is always written, as 0 when never set, and an explicit 0
    ''' looks the same as an unset value.
    ''' </summary>
    Private dOBMatchField As Integer

    '''<remarks/>
    Public Property LastName() As String
        Get
            Return Me.lastNameField
        End Get
        Set
            Me.lastNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property FirstName() As String
        Get
            Return Me.firstNameField
        End Get
        Set
            Me.firstNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Initial() As String
        Get
            Return Me.initialField
        End Get
        Set
            Me.initialField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Address() As String
        Get
            Return Me.addressField
        End Get
        Set
            Me.addressField = value
        End Set
    End Property

    '''<remarks/>
    Public Property City() As String
        Get
            Return Me.cityField
        End Get
        Set
            Me.cityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property State() As String
        Get
            Return Me.stateField
        End Get
        Set
            Me.stateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ZipCode() As String
        Get
            Return Me.zipCodeField
        End Get
        Set
            Me.zipCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ZipPlus4() As String
        Get
            Return Me.zipPlus4Field
        End Get
        Set
            Me.zipPlus4Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property ReportedDate() As String
        Get
            Return Me.reportedDateField
        End Get
        Set
            Me.reportedDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ModifiedDate() As String
        Get
            Return Me.modifiedDateField
        End Get
        Set
            Me.modifiedDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AreaCode() As String
        Get
            Return Me.areaCodeField
        End Get
        Set
            Me.areaCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Phone() As String
        Get
            Return Me.phoneField
        End Get
        Set
            Me.phoneField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BirthMonth() As String
        Get
            Return Me.birthMonthField
        End Get
        Set
            Me.birthMonthField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BirthDay() As String
        Get
            Return Me.birthDayField
        End Get
        Set
            Me.birthDayField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BirthYear() As String
        Get
            Return Me.birthYearField
        End Get
        Set
            Me.birthYearField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DOBMatch() As Integer
        Get
            Return Me.dOBMatchField
        End Get
        Set
            ' The setter stores any Integer as given; no range of values is enforced here.
            Me.dOBMatchField = value
        End Set
    End Property
End Class
