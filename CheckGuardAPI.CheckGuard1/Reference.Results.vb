' Defines the data carried between a web service client and its SOAP service, and the plumbing
' that hands asynchronous call outcomes to event handlers. IDResults is filled by XML
' serialization, which matches each public read/write property to the element of the same name in
' the service's XML namespace. Each *CompletedEventArgs class holds one finished call's result
' array, error and cancel flag, and its Result property rethrows a stored failure before casting
' the first result slot. The delegates fix the handler signature for each completion event, and
' the enums give the fixed value sets the service exchanges as text. Option Strict Off lets the
' CType casts below use VB's runtime conversion rules instead of failing to compile.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard")>  _
Partial Public Class IDResults
    
    ''' <summary>
    ''' Backing store for DataReceived. Like every String field here, it stays Nothing when the
    ''' response omits the element, so callers must handle Nothing as well as empty text.
    ''' </summary>
    Private dataReceivedField As String
    
    ''' <summary>
    ''' ErrorCode is plain text with no parsing here, so any success or failure test on it is left
    ''' entirely to the caller.
    ''' </summary>
    Private errorCodeField As String
    
    Private referenceNoField As String
    
    Private transactionIDField As String
    
    ''' <summary>
    ''' Scores arrive as String rather than a number, so a caller that compares them must parse the
    ''' text and cope with Nothing or non-numeric input.
    ''' </summary>
    Private authScoreField As String
    
    Private checkPointScoreField As String
    
    ''' <summary>
    ''' From here on each result code field is followed by its message field. Keep new fields in the
    ''' same paired layout so the code and its text stay next to each other.
    ''' </summary>
    Private primaryResultField As String
    
    Private primaryResultMessageField As String
    
    Private addressVerificationResultField As String
    
    Private addressVerificationResultMessageField As String
    
    Private addressUnitMismatchResultField As String
    
    Private addressUnitMismatchResultMessageField As String
    
    ''' <summary>
    ''' Phone checks mirror the address checks field for field: a verification result, a
    ''' unit-mismatch result and, further down, a high-risk result, each with its message.
    ''' </summary>
    Private phoneVerificationResultField As String
    
    Private phoneVerificationResultMessageField As String
    
    Private phoneUnitMismatchResultField As String
    
    Private phoneUnitMismatchResultMessageField As String
    
    Private addressTypeResultField As String
    
    Private addressTypeResultMessageField As String
    
    Private addressHighRiskResultField As String
    
    Private addressHighRiskResultMessageField As String
    
    Private phoneHighRiskResultField As String
    
    Private phoneHighRiskResultMessageField As String
    
    ''' <summary>
    ''' The SSN outcome is kept only as a code and message here; the per-record data sits in
    ''' sSNDetailsField and sSNValidationField.
    ''' </summary>
    Private socialSecurityNumberResultField As String
    
    Private socialSecurityNumberResultMessageField As String
    
    ''' <summary>
    ''' Integer fields default to 0, so a count missing from the response cannot be told apart from
    ''' a reported zero.
    ''' </summary>
    Private addressVerificationResidentialMatchesField As Integer
    
    Private addressVerificationBusinessMatchesField As Integer
    
    Private phoneVerificationResidentialMatchesField As Integer
    
    Private phoneVerificationBusinessMatchesField As Integer
    
    ''' <summary>
    ''' Unlike the other result codes, COAResultCode has no paired message field in this class.
    ''' </summary>
    Private cOAResultCodeField As String
    
    ''' <summary>
    ''' The Num... counts are independent values from the response. Nothing here ties them to the
    ''' length of any array property, so loops over SSNDetails or SecurityQuestions should use the
    ''' array's own Length.
    ''' </summary>
    Private numResidentialAddressDetailRecordsField As Integer
    
    Private numBusinessAddressDetailRecordsField As Integer
    
    Private numAddressHighRiskDetailRecordsField As Integer
    
    Private numAddressHighRiskDescriptionRecordsField As Integer
    
    Private numResidentialPhoneDetailRecordsField As Integer
    
    Private numBusinessPhoneDetailRecordsField As Integer
    
    Private numPhoneHighRiskDetailRecordsField As Integer
    
    Private numPhoneHighRiskDescriptionRecordsField As Integer
    
    ''' <summary>
    ''' Count only. The matching records are in sSNDetailsField, and this value is not checked
    ''' against that array's length.
    ''' </summary>
    Private numSSNDetailRecordsField As Integer
    
    Private numCOARecordsField As Integer
    
    Private numCOADescriptionRecordsField As Integer
    
    ''' <summary>
    ''' DL code and message pair, with the detail record held separately in dLDetailsField.
    ''' </summary>
    Private dLResultCodeField As String
    
    Private dLResultMessageField As String
    
    ''' <summary>
    ''' An Integer, unlike the String scores above, so it needs no parsing but reads 0 when absent.
    ''' </summary>
    Private level1ModelScoreField As Integer
    
    Private level1ModelIndicatorField As String
    
    ''' <summary>
    ''' Array of detail records. It is Nothing when the response carries no such element, so test
    ''' for Nothing before reading Length.
    ''' </summary>
    Private sSNDetailsField() As SSNDetail
    
    ''' <summary>
    ''' A single object rather than an array, so at most one DL detail record is kept per result.
    ''' </summary>
    Private dLDetailsField As DLDetail
    
    Private sSNValidationField As SSNValidation
    
    ''' <summary>
    ''' Array of question objects. Like sSNDetailsField, it may be Nothing and must be checked
    ''' before indexing.
    ''' </summary>
    Private securityQuestionsField() As Questions
    
    Public Property DataReceived() As String
        Get
            ' Every property in this class is a plain pass-through to its backing field with no
            ' validation or conversion. The serializer writes the public properties in the order
            ' they are declared, so reordering them changes the order of elements in serialized
            ' output.
            Return Me.dataReceivedField
        End Get
        Set
            ' Accepts any value, Nothing included. No format or range check exists here, so checks
            ' on incoming data belong to the caller.
            Me.dataReceivedField = value
        End Set
    End Property
    
    Public Property ErrorCode() As String
        Get
            Return Me.errorCodeField
        End Get
        Set
            Me.errorCodeField = value
        End Set
    End Property
    
    Public Property ReferenceNo() As String
        Get
            Return Me.referenceNoField
        End Get
        Set
            Me.referenceNoField = value
        End Set
    End Property
    
    Public Property TransactionID() As String
        Get
            ' Returns exactly what the service sent, or Nothing if the element was absent.
            Return Me.transactionIDField
        End Get
        Set
            Me.transactionIDField = value
        End Set
    End Property
    
    Public Property AuthScore() As String
        Get
            ' Raw text. For example, a caller wanting a number must call Integer.TryParse on it,
            ' and TryParse simply fails on Nothing.
            Return Me.authScoreField
        End Get
        Set
            Me.authScoreField = value
        End Set
    End Property
    
    Public Property CheckPointScore() As String
        Get
            Return Me.checkPointScoreField
        End Get
        Set
            Me.checkPointScoreField = value
        End Set
    End Property
    
    Public Property PrimaryResult() As String
        Get
            ' The overall outcome code. Its message counterpart is PrimaryResultMessage, which is
            ' read independently.
            Return Me.primaryResultField
        End Get
        Set
            Me.primaryResultField = value
        End Set
    End Property
    
    Public Property PrimaryResultMessage() As String
        Get
            Return Me.primaryResultMessageField
        End Get
        Set
            Me.primaryResultMessageField = value
        End Set
    End Property
    
    Public Property AddressVerificationResult() As String
        Get
            Return Me.addressVerificationResultField
        End Get
        Set
            Me.addressVerificationResultField = value
        End Set
    End Property
    
    Public Property AddressVerificationResultMessage() As String
        Get
            Return Me.addressVerificationResultMessageField
        End Get
        Set
            Me.addressVerificationResultMessageField = value
        End Set
    End Property
    
    Public Property AddressUnitMismatchResult() As String
        Get
            Return Me.addressUnitMismatchResultField
        End Get
        Set
            Me.addressUnitMismatchResultField = value
        End Set
    End Property
    
    Public Property AddressUnitMismatchResultMessage() As String
        Get
            Return Me.addressUnitMismatchResultMessageField
        End Get
        Set
            Me.addressUnitMismatchResultMessageField = value
        End Set
    End Property
    
    Public Property PhoneVerificationResult() As String
        Get
            Return Me.phoneVerificationResultField
        End Get
        Set
            Me.phoneVerificationResultField = value
        End Set
    End Property
    
    Public Property PhoneVerificationResultMessage() As String
        Get
            Return Me.phoneVerificationResultMessageField
        End Get
        Set
            Me.phoneVerificationResultMessageField = value
        End Set
    End Property
    
    Public Property PhoneUnitMismatchResult() As String
        Get
            Return Me.phoneUnitMismatchResultField
        End Get
        Set
            Me.phoneUnitMismatchResultField = value
        End Set
    End Property
    
    Public Property PhoneUnitMismatchResultMessage() As String
        Get
            Return Me.phoneUnitMismatchResultMessageField
        End Get
        Set
            Me.phoneUnitMismatchResultMessageField = value
        End Set
    End Property
    
    Public Property AddressTypeResult() As String
        Get
            Return Me.addressTypeResultField
        End Get
        Set
            Me.addressTypeResultField = value
        End Set
    End Property
    
    Public Property AddressTypeResultMessage() As String
        Get
            Return Me.addressTypeResultMessageField
        End Get
        Set
            Me.addressTypeResultMessageField = value
        End Set
    End Property
    
    Public Property AddressHighRiskResult() As String
        Get
            Return Me.addressHighRiskResultField
        End Get
        Set
            Me.addressHighRiskResultField = value
        End Set
    End Property
    
    Public Property AddressHighRiskResultMessage() As String
        Get
            Return Me.addressHighRiskResultMessageField
        End Get
        Set
            Me.addressHighRiskResultMessageField = value
        End Set
    End Property
    
    Public Property PhoneHighRiskResult() As String
        Get
            Return Me.phoneHighRiskResultField
        End Get
        Set
            Me.phoneHighRiskResultField = value
        End Set
    End Property
    
    Public Property PhoneHighRiskResultMessage() As String
        Get
            Return Me.phoneHighRiskResultMessageField
        End Get
        Set
            Me.phoneHighRiskResultMessageField = value
        End Set
    End Property
    
    Public Property SocialSecurityNumberResult() As String
        Get
            Return Me.socialSecurityNumberResultField
        End Get
        Set
            Me.socialSecurityNumberResultField = value
        End Set
    End Property
    
    Public Property SocialSecurityNumberResultMessage() As String
        Get
            Return Me.socialSecurityNumberResultMessageField
        End Get
        Set
            Me.socialSecurityNumberResultMessageField = value
        End Set
    End Property
    
    Public Property AddressVerificationResidentialMatches() As Integer
        Get
            ' Returns 0 both when the service reported no matches and when the element was
            ' missing, per the Integer default.
            Return Me.addressVerificationResidentialMatchesField
        End Get
        Set
            Me.addressVerificationResidentialMatchesField = value
        End Set
    End Property
    
    Public Property AddressVerificationBusinessMatches() As Integer
        Get
            Return Me.addressVerificationBusinessMatchesField
        End Get
        Set
            Me.addressVerificationBusinessMatchesField = value
        End Set
    End Property
    
    Public Property PhoneVerificationResidentialMatches() As Integer
        Get
            Return Me.phoneVerificationResidentialMatchesField
        End Get
        Set
            Me.phoneVerificationResidentialMatchesField = value
        End Set
    End Property
    
    Public Property PhoneVerificationBusinessMatches() As Integer
        Get
            Return Me.phoneVerificationBusinessMatchesField
        End Get
        Set
            Me.phoneVerificationBusinessMatchesField = value
        End Set
    End Property
    
    Public Property COAResultCode() As String
        Get
            ' Text code with no message companion in this class.
            Return Me.cOAResultCodeField
        End Get
        Set
            Me.cOAResultCodeField = value
        End Set
    End Property
    
    Public Property NumResidentialAddressDetailRecords() As Integer
        Get
            ' Reported count only. No detail array for residential address records exists in this
            ' class, so the records themselves are not available here.
            Return Me.numResidentialAddressDetailRecordsField
        End Get
        Set
            Me.numResidentialAddressDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumBusinessAddressDetailRecords() As Integer
        Get
            Return Me.numBusinessAddressDetailRecordsField
        End Get
        Set
            Me.numBusinessAddressDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumAddressHighRiskDetailRecords() As Integer
        Get
            Return Me.numAddressHighRiskDetailRecordsField
        End Get
        Set
            Me.numAddressHighRiskDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumAddressHighRiskDescriptionRecords() As Integer
        Get
            Return Me.numAddressHighRiskDescriptionRecordsField
        End Get
        Set
            Me.numAddressHighRiskDescriptionRecordsField = value
        End Set
    End Property
    
    Public Property NumResidentialPhoneDetailRecords() As Integer
        Get
            Return Me.numResidentialPhoneDetailRecordsField
        End Get
        Set
            Me.numResidentialPhoneDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumBusinessPhoneDetailRecords() As Integer
        Get
            Return Me.numBusinessPhoneDetailRecordsField
        End Get
        Set
            Me.numBusinessPhoneDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumPhoneHighRiskDetailRecords() As Integer
        Get
            Return Me.numPhoneHighRiskDetailRecordsField
        End Get
        Set
            Me.numPhoneHighRiskDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumPhoneHighRiskDescriptionRecords() As Integer
        Get
            Return Me.numPhoneHighRiskDescriptionRecordsField
        End Get
        Set
            Me.numPhoneHighRiskDescriptionRecordsField = value
        End Set
    End Property
    
    Public Property NumSSNDetailRecords() As Integer
        Get
            ' May differ from SSNDetails.Length, since both are set independently. For example, a
            ' response with this at 2 but no SSNDetails element leaves the array Nothing.
            Return Me.numSSNDetailRecordsField
        End Get
        Set
            Me.numSSNDetailRecordsField = value
        End Set
    End Property
    
    Public Property NumCOARecords() As Integer
        Get
            Return Me.numCOARecordsField
        End Get
        Set
            Me.numCOARecordsField = value
        End Set
    End Property
    
    Public Property NumCOADescriptionRecords() As Integer
        Get
            Return Me.numCOADescriptionRecordsField
        End Get
        Set
            Me.numCOADescriptionRecordsField = value
        End Set
    End Property
    
    Public Property DLResultCode() As String
        Get
            Return Me.dLResultCodeField
        End Get
        Set
            Me.dLResultCodeField = value
        End Set
    End Property
    
    Public Property DLResultMessage() As String
        Get
            Return Me.dLResultMessageField
        End Get
        Set
            Me.dLResultMessageField = value
        End Set
    End Property
    
    Public Property Level1ModelScore() As Integer
        Get
            ' Integer read with no conversion. An absent value reads as 0, the same as a real
            ' score of 0.
            Return Me.level1ModelScoreField
        End Get
        Set
            Me.level1ModelScoreField = value
        End Set
    End Property
    
    Public Property Level1ModelIndicator() As String
        Get
            Return Me.level1ModelIndicatorField
        End Get
        Set
            Me.level1ModelIndicatorField = value
        End Set
    End Property
    
    Public Property SSNDetails() As SSNDetail()
        Get
            ' Returns the array reference itself, not a copy, so changing its elements changes
            ' this object's state.
            Return Me.sSNDetailsField
        End Get
        Set
            ' Stores the caller's array reference, so later edits to that array by the caller show
            ' through this property.
            Me.sSNDetailsField = value
        End Set
    End Property
    
    Public Property DLDetails() As DLDetail
        Get
            ' A single object reference, which may be Nothing when the response lacks it.
            Return Me.dLDetailsField
        End Get
        Set
            Me.dLDetailsField = value
        End Set
    End Property
    
    Public Property SSNValidation() As SSNValidation
        Get
            ' Reference to a nested SSNValidation object, or Nothing if the element was absent.
            Return Me.sSNValidationField
        End Get
        Set
            Me.sSNValidationField = value
        End Set
    End Property
    
    Public Property SecurityQuestions() As Questions()
        Get
            ' Same reference semantics as SSNDetails: no copy is made on read.
            Return Me.securityQuestionsField
        End Get
        Set
            ' Setting Nothing removes the questions, and a later serialization then writes no
            ' questions element.
            Me.securityQuestionsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerifySingleCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The completed call's output values. Only index 0 is read, so a Nothing array throws
    ''' NullReferenceException and an empty array throws IndexOutOfRangeException from Result.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so only code in the same assembly can build these arguments. The results array is
    ''' stored as given, not copied.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' The base class keeps the error, cancel flag and user state, and those values decide
        ' whether Result throws.
        MyBase.New(exception, cancelled, userState)
        ' Assigned after the base call. The field shares its name with the parameter, so Me is
        ' needed to reach the field.
        Me.results = results
    End Sub
    
    ''' <summary>
    ''' Read this only after deciding how to treat Error and Cancelled, because reading it on a
    ''' failed call throws rather than returning Nothing.
    ''' </summary>
    Public ReadOnly Property Result() As String
        Get
            ' From the base class. It throws a TargetInvocationException wrapping Error when Error
            ' is set, otherwise InvalidOperationException when Cancelled is True, and returns
            ' normally only for a successful call.
            Me.RaiseExceptionIfNecessary
            ' Under Option Strict Off, CType to String uses VB's runtime conversion. Nothing stays
            ' Nothing, and a non-string value is converted, for example the Integer 5 becomes "5".
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerifyIDCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' Same construction as the other event argument classes: the base stores the outcome and
        ' this class keeps only the raw results.
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As IDResults
        Get
            ' Guards the cast below. A failed call raises its wrapped error here instead of
            ' returning a partly filled IDResults.
            Me.RaiseExceptionIfNecessary
            ' A reference cast. Nothing passes through as Nothing, and any object that is not an
            ' IDResults throws InvalidCastException.
            Return CType(Me.results(0),IDResults)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerifyIDSimpleCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' String conversion as in VerifySingleCompletedEventArgs: a Nothing slot yields
            ' Nothing, not an empty string.
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerifyCheckCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Returns the service's text reply unchanged once the error and cancel checks pass.
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class UpdateChecksCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As CheckRecord()
        Get
            Me.RaiseExceptionIfNecessary
            ' Cast to an array of CheckRecord. An empty array from the service comes back as a
            ' zero-length array, and a missing one as Nothing.
            Return CType(Me.results(0),CheckRecord())
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class IsFraudCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            ' If Error is set, this throws even though a Boolean result might look harmless to
            ' read.
            Me.RaiseExceptionIfNecessary
            ' CType of Nothing to Boolean gives False, so a missing result reads the same as a
            ' genuine False answer.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class RegisterCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Error and cancel checks first, then the String conversion below.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetCurrentStatusCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As sAccountStatus
        Get
            Me.RaiseExceptionIfNecessary
            ' Converts the first slot to sAccountStatus. Any slot value of another type fails at
            ' run time, not compile time.
            Return CType(Me.results(0),sAccountStatus)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class VerifyCheckGuardCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As CheckRecord
        Get
            Me.RaiseExceptionIfNecessary
            ' A single CheckRecord, unlike UpdateChecksCompletedEventArgs, which returns an array
            ' of them.
            Return CType(Me.results(0),CheckRecord)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetCompanyInfoDataCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As sInfoData
        Get
            Me.RaiseExceptionIfNecessary
            ' Same target type as GetInfoDataCompletedEventArgs, so both calls hand back sInfoData
            ' and handlers can share the code that reads it.
            Return CType(Me.results(0),sInfoData)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetInfoDataCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As sInfoData
        Get
            Me.RaiseExceptionIfNecessary
            ' Cast of the first slot. Nothing passes through, and handlers must check for it
            ' before using members.
            Return CType(Me.results(0),sInfoData)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class CheckOFACCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As sOFACData
        Get
            Me.RaiseExceptionIfNecessary
            ' One sOFACData object, whereas CheckOFACNewCompletedEventArgs returns an array of
            ' them.
            Return CType(Me.results(0),sOFACData)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class CheckOFACQuickCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Boolean conversion as in IsFraudCompletedEventArgs: a Nothing slot becomes False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class CheckOFACNewCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As sOFACData()
        Get
            Me.RaiseExceptionIfNecessary
            ' Array form. A zero-length array and Nothing are distinct results, and handlers
            ' should treat both.
            Return CType(Me.results(0),sOFACData())
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class CheckOFACSimpleCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Plain text result after the standard error and cancel checks.
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Partial Public Class GetSalesTaxInfoByZipCodeCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As DataSet
        Get
            Me.RaiseExceptionIfNecessary
            ' Returns the DataSet reference held in the results array. Tables are then read by the
            ' caller, and no schema check happens here.
            Return CType(Me.results(0),DataSet)
        End Get
    End Property
End Class

''' <summary>
''' Unlike the other handlers, this one receives the base AsyncCompletedEventArgs with no Result
''' property, so a handler can only inspect Error, Cancelled and UserState.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub AddCheckCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' Handler signature for the completion of the call whose result is one sOFACData.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOFACCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOFACCompletedEventArgs)

''' <summary>
''' Handler signature paired with the array-returning CheckOFACNewCompletedEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOFACNewCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOFACNewCompletedEventArgs)

''' <summary>
''' Handler for the Boolean-result variant, where a missing value reads as False.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOFACQuickCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOFACQuickCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOFACSimpleCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOFACSimpleCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetCompanyInfoDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetCompanyInfoDataCompletedEventArgs)

''' <summary>
''' Handler receives GetCurrentStatusCompletedEventArgs, whose Result is an sAccountStatus.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetCurrentStatusCompletedEventHandler(ByVal sender As Object, ByVal e As GetCurrentStatusCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetInfoDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoDataCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub GetSalesTaxInfoByZipCodeCompletedEventHandler(ByVal sender As Object, ByVal e As GetSalesTaxInfoByZipCodeCompletedEventArgs)

''' <summary>
''' Handler for the Boolean IsFraud result. Check e.Error before e.Result, since reading Result on a
''' failed call throws.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub IsFraudCompletedEventHandler(ByVal sender As Object, ByVal e As IsFraudCompletedEventArgs)

''' <summary>
''' Members take values by position, from Pending = 0 through Void = 9. The XML serializer writes
''' the member name as text, so renaming a member changes the value sent, and reordering changes the
''' integer behind each name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard")>  _
Public Enum StatusTypes
    
    ''' <summary>
    ''' First member, value 0, so it is the value of any StatusTypes variable or field never set.
    ''' </summary>
    Pending
    
    Approved
    
    Submitted
    
    Hold
    
    Deleted
    
    ''' <summary>
    ''' Value 5. It is written to XML as the literal text "BadCheck".
    ''' </summary>
    BadCheck
    
    LateReturn
    
    Auth
    
    Cleared
    
    ''' <summary>
    ''' Last member, value 9. Adding members after it keeps existing values stable, while inserting
    ''' before it shifts them.
    ''' </summary>
    Void
End Enum

''' <summary>
''' Handler receives UpdateChecksCompletedEventArgs, whose Result is an array of CheckRecord.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub UpdateChecksCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateChecksCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub VerifyCheckCompletedEventHandler(ByVal sender As Object, ByVal e As VerifyCheckCompletedEventArgs)

''' <summary>
''' Handler paired with the single-CheckRecord result, as opposed to the UpdateChecks array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub VerifyCheckGuardCompletedEventHandler(ByVal sender As Object, ByVal e As VerifyCheckGuardCompletedEventArgs)

''' <summary>
''' Handler whose Result is a full IDResults object rather than text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub VerifyIDCompletedEventHandler(ByVal sender As Object, ByVal e As VerifyIDCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub VerifyIDSimpleCompletedEventHandler(ByVal sender As Object, ByVal e As VerifyIDSimpleCompletedEventArgs)

''' <summary>
''' Handler whose Result is converted to String by VB's runtime conversion.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub VerifySingleCompletedEventHandler(ByVal sender As Object, ByVal e As VerifySingleCompletedEventArgs)

''' <summary>
''' Account tiers by position: Demo = 0, Regular = 1, Regular_Plus_Service = 2, Enterprise = 3. The
''' serializer exchanges them as member-name text.
''' </summary>
<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
Public Enum eAccountType
    
    ''' <summary>
    ''' Value 0, and therefore the default for an unset eAccountType.
    ''' </summary>
    Demo
    
    Regular
    
    ''' <summary>
    ''' No XML name override is applied, so the serialized text is exactly "Regular_Plus_Service",
    ''' underscores included, and renaming it changes what is sent.
    ''' </summary>
    Regular_Plus_Service
    
    ''' <summary>
    ''' Highest value, 3. Comparisons such as "at least Regular" depend on this ordering, which
    ''' reordering would change.
    ''' </summary>
    Enterprise
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard")>  _
Partial Public Class SSNValidation
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cyviniainc.com/CheckGuard")>  _
Partial Public Class sOFACData
End Class
