' Wraps a native check-scanner library, declared below with its numeric status codes, so callers
' can list devices, open and close one, query its status, usage and capabilities as XML, and scan
' a check, ID card or magnetic stripe. Callers set DeviceName and the scan settings through
' properties, open the device with InitializeScanner, then call ProcessDocument. ProcessDocument
' builds an options buffer, runs the scan, reads the reply and fills MICRData and Result. Most
' native calls pass their status to SetLastError, so LastErrorCode and LastErrorString describe
' the latest of those calls rather than the latest failure. The query methods parse the device's
' XML reply into a DataSet and read the first row of its first table.
Imports System.IO
Imports System.Xml

<Serializable()> _
Public Class CheckReader

    Public Const MTMICR_NOTIFY_DEVICE_STATUS = 1
    ''' <summary>
    ''' Status codes returned by the native functions. Callers compare against MICR_ST_OK (zero) to
    ''' decide success, and GetErrorCodeDescription turns each code into text.
    ''' </summary>
    Public Const MICR_ST_OK = 0
    Public Const MICR_ST_UNKNOWN_ERROR = 1
    Public Const MICR_ST_BAD_PARAMETER = 2
    Public Const MICR_ST_PENDING = 3
    Public Const MICR_ST_FAILED = 4
    Public Const MICR_ST_OVERFLOW = 5
    Public Const MICR_ST_DEVICE_NOT_FOUND = 6
    Public Const MICR_ST_ACCESS_DENIED = 7
    Public Const MICR_ST_DEVICE_NOT_RESPONDING = 8
    Public Const MICR_ST_DEVICE_NOT_READY = 9
    Public Const MICR_ST_HOPPER_EMPTY = 10
    Public Const MICR_ST_FILE_COPY_ERROR = 11
    Public Const MICR_ST_DEVICE_PROCESS_ERROR = 12
    Public Const MICR_ST_IMAGE_NOT_SPECIFIED = 13
    Public Const MICR_ST_IMAGE_NOT_FOUND = 14
    Public Const MICR_ST_NO_CHECKS_PRESENT = 15
    Public Const MICR_ST_NOT_ENOUGH_MEMORY = 16
    Public Const MICR_ST_KEY_NOT_FOUND = 17
    Public Const MICR_ST_SECTION_NOT_FOUND = 18
    Public Const MICR_ST_INVALID_SECTION = 19
    Public Const MICR_ST_INVALID_DATA = 20
    Public Const MICR_ST_FUNCTION_NOT_SUPPORTED = 21
    Public Const MICR_ST_MEMORY_ALLOCATION_PROBLEM = 22
    Public Const MICR_ST_REQUEST_TIMEDOUT = 23
    Public Const MICR_ST_QUERY_DATA_LENGTH_ERROR = 24
    Public Const MICR_ST_DEVICE_CONNECTION_ERROR = 25
    Public Const MICR_ST_DEVICE_NOT_OPEN = 26
    Public Const MICR_ST_ERR_GET_DOM_POINTER = 27
    Public Const MICR_ST_ERR_LOAD_XML = 28
    Public Const MICR_ST_KEY_NUMBER_NOT_FOUND = 29
    Public Const MICR_ST_ERR_INTERNET_CONNECT = 30
    Public Const MICR_ST_ERR_HTTP_OPEN_REQUEST = 31
    Public Const MICR_ST_ERR_HTTP_SEND_REQUEST = 32
    Public Const MICR_ST_ERR_CREATE_EVENT = 33
    Public Const MICR_ST_ERR_DOM_CREATE_NODE = 34
    Public Const MICR_ST_ERR_DOM_QUERY_INTERFACE = 35
    Public Const MICR_ST_ERR_DOM_ADD_KEY = 36
    Public Const MICR_ST_ERR_DOM_APPEND_CHILD = 37
    Public Const MICR_ST_ERR_DOM_GET_DOCUMENT_ELEMENT = 38
    Public Const MICR_ST_ERR_DOM_GET_XML = 39
    Public Const MICR_ST_ERR_DOM_GET_ITEM = 40
    Public Const MICR_ST_ERR_DOM_GET_CHILD_NODES = 41
    Public Const MICR_ST_ERR_DOM_GET_BASE_NAME = 42
    Public Const MICR_ST_ERR_DOM_GET_LENGTH = 43
    Public Const MICR_ST_ERR_DOM_GET_ELEMENT_BY_TAG_NAME = 44
    Public Const MICR_ST_ERR_DOM_GET_TEXT = 45
    Public Const MICR_ST_ERR_DOM_PUT_TEXT = 46
    Public Const MICR_ST_ERR_HTTP_QUERY_INFO = 47
    Public Const MICR_ST_INSUFFICIENT_DATA = 48
    Public Const MICR_ST_BAD_HTTP_CONNECTION = 49
    Public Const MICR_ST_CONTENT_ZERO_LENGTH = 50
    Public Const MICR_ST_BAD_DEVICE_NAME = 51
    Public Const MICR_ST_BAD_DATA = 52
    Public Const MICR_ST_BAD_SECTION_NAME = 53
    Public Const MICR_ST_BAD_KEY_NAME = 54
    Public Const MICR_ST_BAD_VALUE_BUFFER = 55
    Public Const MICR_ST_BAD_BUFFER_LENGTH = 56
    Public Const MICR_ST_BAD_QUERY_PARM = 57
    Public Const MICR_ST_BAD_IMAGE_NAME = 58
    Public Const MICR_ST_BAD_BUFFER = 59
    Public Const MICR_ST_BAD_BUFFER_SIZE = 60
    Public Const MICR_ST_CONNECT_REQUEST_TIMEDOUT = 61
    Public Const MICR_ST_INSUFFICIENT_DISKSPACE = 62
    Public Const MICR_ST_MSXML_NOT_FOUND = 63
    Public Const MICR_ST_QUERY_CONTENT_ERROR = 64
    Public Const MICR_ST_ERR_INTERNET_CONNECTION = 65
    Public Const MICR_ST_BAD_DEVICE_IP_OR_DOMAIN_NAME = 66
    Public Const MICR_ST_USB_GET_DATA_FAILED = 67
    Public Const MICR_ST_WININET_GET_DATA_FAILED = 68
    Public Const MICR_ST_HTTP_HEADER_NOT_FOUND = 69

    ''' <summary>
    ''' String parameters are passed ByRef as buffers that the native side reads or fills. Callers
    ''' pre-fill them with spaces or Chr(0) to the capacity they pass in the matching size argument,
    ''' and strip the padding afterward. The options and DocInfo strings hold the settings and
    ''' results that MTMICRSetValue and MTMICRGetValue write and read by section and key.
    ''' </summary>
    Declare Function MTMICRGetDevice Lib "mtxmlmcr" (ByVal dwDeviceContext As Integer, ByRef DeviceName As String) As Integer
    Declare Function MTMICROpenDevice Lib "mtxmlmcr" (ByRef DeviceName As String) As Integer
    Declare Function MTMICRCloseDevice Lib "mtxmlmcr" (ByRef DeviceName As String) As Integer
    Declare Function MTMICRSetValue Lib "mtxmlmcr" (ByRef Options As String, ByRef Section As String, ByRef Key As String, ByRef Value As String, ByRef BufferSize As Integer) As Integer
    Declare Function MTMICRGetValue Lib "mtxmlmcr" (ByRef Options As String, ByRef Section As String, ByRef Key As String, ByRef Result As String, ByRef BufferSize As Integer) As Integer
    Declare Function MTMICRSetIndexValue Lib "mtxmlmcr" (ByRef Options As String, ByRef Section As String, ByRef Key As String, ByVal nIndex As Integer, ByRef Value As String, ByRef BufferSize As Integer) As Integer
    Declare Function MTMICRGetIndexValue Lib "mtxmlmcr" (ByRef Options As String, ByRef Section As String, ByRef Key As String, ByVal nIndex As Integer, ByRef Result As String, ByRef BufferSize As Integer) As Integer
    Declare Function MTMICRQueryInfo Lib "mtxmlmcr" (ByRef DevName As String, ByRef pcQueryParam As String, ByRef Result As String, ByRef Length As Integer) As Integer
    Declare Function MTMICRProcessCheck Lib "mtxmlmcr" (ByRef DeviceName As String, ByRef Options As String, ByRef DocInfo As String, ByRef DocInfoSize As Integer) As Integer
    Declare Function MTMICRGetImage Lib "mtxmlmcr" (ByRef DeviceName As String, ByRef ImageId As String, ByRef ImageBuffer As String, ByRef ImageSize As Integer) As Integer
    Declare Function MTMICRSendCommand Lib "mtxmlmcr" (ByRef DeviceName As String, ByRef Command As String, ByRef Result As String, ByRef BufferSize As Integer) As Integer

    Private intScannerType As Integer = 1
    ''' <summary>
    ''' ProcessDocument replaces this for every check and stripe read that reaches its result stage,
    ''' and for ID reads that return a front image. Otherwise it keeps its previous value.
    ''' </summary>
    Public MICRData As CheckReader.sMICRData = Nothing
    Dim strFileName As String = ""
    Dim intReadType As ReadTypes
    Dim intColorOption As ColorOptions
    Dim m_EndorseCheck As Boolean = False
    Dim m_EndorsementText As String = ""
    ''' <summary>
    ''' The font and style fields are never initialised here, so until set they hold 0, which is not
    ''' a member of either enum. ProcessDocument sends them with ToString, which gives "0" in that
    ''' case.
    ''' </summary>
    Dim m_EndorsementFont As CheckReader.EndorsementFonts
    Dim m_EndorsementStyle As CheckReader.EndorsementStyles
    Dim m_FrontPrint As Boolean = False
    Dim m_FrontText As String = ""
    Dim m_FrontFont As CheckReader.EndorsementFonts
    Dim m_FrontStyle As CheckReader.EndorsementStyles
    ''' <summary>
    ''' Defaults to 100; the PrintRate setter keeps it within 50 to 250.
    ''' </summary>
    Dim m_PrintRate As Integer = 100
    Dim strDeviceName As String = ""
    ''' <summary>
    ''' Backing field for Result, starting as Failed. ProcessDocument writes it. Other methods
    ''' declare a local intResult of the same name, so their status codes never touch Result.
    ''' </summary>
    Dim intResult As Integer = Results.Failed
    Dim MyOptions As String = ""
    ''' <summary>
    ''' Only SetLastError sets these two, so they hold the status of the most recent native call
    ''' that reports through it, including a success (code 0, "Success").
    ''' </summary>
    Property LastErrorCode As Integer = 0
    Property LastErrorString As String = ""

    ''' <summary>
    ''' Maps the MICR_ST_ codes above by name. Any code outside the table returns "Unknown Error.".
    ''' </summary>
    Private Function GetErrorCodeDescription(ErrorCode As Integer)
        Select Case ErrorCode 'Now let's see what type of error code we got (if any!) and display it.
            Case MICR_ST_OK
                Return "Success"
            Case MICR_ST_UNKNOWN_ERROR
                Return "Unknown Error"
            Case MICR_ST_BAD_PARAMETER
                Return "Bad Parameter"
            Case MICR_ST_PENDING
                Return "Operation Pending"
            Case MICR_ST_FAILED
                Return "Operation Failed"
            Case MICR_ST_OVERFLOW
                Return "OverFlow"
            Case MICR_ST_DEVICE_NOT_FOUND
                Return "Device Not Found"
            Case MICR_ST_ACCESS_DENIED
                Return "Access Denied"
            Case MICR_ST_DEVICE_NOT_RESPONDING
                Return "Device Not Responding"
            Case MICR_ST_DEVICE_NOT_READY
                Return "Device Not Ready"
            Case MICR_ST_HOPPER_EMPTY
                Return "Hopper Empty"
            Case MICR_ST_FILE_COPY_ERROR
                Return "Error Copying File"
            Case MICR_ST_DEVICE_PROCESS_ERROR
                Return "Error Reading Check"
            Case MICR_ST_IMAGE_NOT_SPECIFIED
                Return "No Images Specified"
            Case MICR_ST_IMAGE_NOT_FOUND
                Return "No Image Found"
            Case MICR_ST_NO_CHECKS_PRESENT
                Return "No Checks to Process"
            Case MICR_ST_NOT_ENOUGH_MEMORY
                Return "Not Enough Memory"
            Case MICR_ST_KEY_NOT_FOUND
                Return "Key not found"
            Case MICR_ST_SECTION_NOT_FOUND
                Return "Section not found"
            Case MICR_ST_INVALID_SECTION
                Return "Invalid Section"
            Case MICR_ST_INVALID_DATA
                Return "Invalid data"
            Case MICR_ST_FUNCTION_NOT_SUPPORTED
                Return "Function not supported"
            Case MICR_ST_MEMORY_ALLOCATION_PROBLEM
                Return "Error allocating memory"
            Case MICR_ST_REQUEST_TIMEDOUT
                Return "Request timed out."
            Case MICR_ST_QUERY_DATA_LENGTH_ERROR
                Return "Error getting the length of the data returned from the device."
            Case MICR_ST_DEVICE_CONNECTION_ERROR
                Return "Error connecting to the device."
            Case MICR_ST_DEVICE_NOT_OPEN
                Return "Error device is not open."
            Case MICR_ST_ERR_GET_DOM_POINTER
                Return "Error getting the pointer to DOM."
            Case MICR_ST_ERR_LOAD_XML
                Return "Error loading XML."
            Case MICR_ST_KEY_NUMBER_NOT_FOUND
                Return "Error finding key number."
            Case MICR_ST_ERR_INTERNET_CONNECT
                Return "Error connecting to internet."
            Case MICR_ST_ERR_HTTP_OPEN_REQUEST
                Return "Error HTTP Open."
            Case MICR_ST_ERR_HTTP_SEND_REQUEST
                Return "Error HTTP Send."
            Case MICR_ST_ERR_CREATE_EVENT
                Return "Error creating event."
            Case MICR_ST_ERR_DOM_CREATE_NODE
                Return "Error DOM: creating node."
            Case MICR_ST_ERR_DOM_QUERY_INTERFACE
                Return "Error DOM: query interface."
            Case MICR_ST_ERR_DOM_ADD_KEY
                Return "Error DOM: add key."
            Case MICR_ST_ERR_DOM_APPEND_CHILD
                Return "Error DOM: append child."
            Case MICR_ST_ERR_DOM_GET_DOCUMENT_ELEMENT
                Return "Error DOM: get document element."
            Case MICR_ST_ERR_DOM_GET_XML
                Return "Error DOM: get xml."
            Case MICR_ST_ERR_DOM_GET_ITEM
                Return "Error DOM: get item."
            Case MICR_ST_ERR_DOM_GET_CHILD_NODES
                Return "Error DOM: get child node."
            Case MICR_ST_ERR_DOM_GET_BASE_NAME
                Return "Error DOM: get base name."
            Case MICR_ST_ERR_DOM_GET_LENGTH
                Return "Error DOM: get length."
            Case MICR_ST_ERR_DOM_GET_ELEMENT_BY_TAG_NAME
                Return "Error DOM: get element by tag name."
            Case MICR_ST_ERR_DOM_GET_TEXT
                Return "Error DOM: get text."
            Case MICR_ST_ERR_DOM_PUT_TEXT
                Return "Error DOM: put text."
            Case MICR_ST_ERR_HTTP_QUERY_INFO
                Return "Error HTP Query Info."
            Case MICR_ST_INSUFFICIENT_DATA
                Return "Error insufficient data."
            Case MICR_ST_BAD_HTTP_CONNECTION
                Return "Error Bad HTTP Connection"
            Case MICR_ST_CONTENT_ZERO_LENGTH
                Return "Error Get Zero Content Length"
            Case MICR_ST_BAD_DEVICE_NAME
                Return "Error Bad Device Name"
            Case MICR_ST_BAD_DATA
                Return "Error Bad Doc Info Buffer"
            Case MICR_ST_BAD_SECTION_NAME
                Return "Error Bad Section Name"
            Case MICR_ST_BAD_KEY_NAME
                Return "Error Bad Key Name"
            Case MICR_ST_BAD_VALUE_BUFFER
                Return "Error Bad Value Buffer"
            Case MICR_ST_BAD_BUFFER_LENGTH
                Return "Error Bad Buffer Length"
            Case MICR_ST_BAD_QUERY_PARM
                Return "Error Bad Query Parameter"
            Case MICR_ST_BAD_IMAGE_NAME
                Return "Error Bad Image Name"
            Case MICR_ST_BAD_BUFFER
                Return "Error Bad Buffer"
            Case MICR_ST_BAD_BUFFER_SIZE
                Return "Error Bad Buffer Size"
            Case MICR_ST_CONNECT_REQUEST_TIMEDOUT
                Return "Error Bad Connect Request Timeout."
            Case MICR_ST_INSUFFICIENT_DISKSPACE
                Return "Error Insufficient Disk space."
            Case MICR_ST_MSXML_NOT_FOUND
                Return "Error MSXML Not Found."
            Case MICR_ST_QUERY_CONTENT_ERROR
                Return "Error Query Content failed."
            Case MICR_ST_ERR_INTERNET_CONNECTION
                Return "Error Internet Connection failed."
            Case MICR_ST_BAD_DEVICE_IP_OR_DOMAIN_NAME
                Return "Error Bad IP or Domain name."
            Case MICR_ST_USB_GET_DATA_FAILED
                Return "Error USB Get Data Failed."
            Case MICR_ST_WININET_GET_DATA_FAILED
                Return "Error WinInet Get Data Failed."
            Case MICR_ST_HTTP_HEADER_NOT_FOUND
                Return "Error HTTP Header Not Found."
            Case Else
                Return "Unknown Error."
        End Select
    End Function

    ''' <summary>
    ''' Selects the branch ProcessDocument takes, both when writing scan options and when reading
    ''' results back.
    ''' </summary>
    Enum ReadTypes
        Check = 0
        ID = 1
        MSR = 2
    End Enum

    Enum Results
        Success = 0
        Failed = 1
    End Enum

    ''' <summary>
    ''' In a check read the chosen option gives both sides the same colour, compression and file
    ''' type. ID reads treat anything but BW as full colour, so HiResBW gives a colour ID image.
    ''' </summary>
    Enum ColorOptions
        BW = 0
        Color = 1
        HiResBW = 2
    End Enum

    ''' <summary>
    ''' ProcessDocument writes the member names into the options buffer through ToString, not the
    ''' numbers.
    ''' </summary>
    Enum EndorsementFonts
        INTFONT1 = 1
        INTFONT2 = 2
    End Enum

    Enum EndorsementStyles
        NORMAL = 1
        BOLD = 2
        WIDE = 3
    End Enum

    ''' <summary>
    ''' ProcessDocument fills this structure, and which fields it sets depends on ReadType. For
    ''' stripe reads, RawMICRData holds the three track strings joined together. ImageS1 comes from
    ''' image index 1 (the front for checks and IDs) and ImageS2 from index 2 (the back for checks).
    ''' </summary>
    Public Structure sMICRData
        Public RawMICRData As String
        Public AccountNumber As String
        Public RoutingNumber As String
        Public CheckNumber As String
        Public ImageS1 As Image
        Public ImageS2 As Image
        Public FirmwareVersion As String
    End Structure

    Public Property FileName() As String
        Get
            Return (strFileName)
        End Get
        Set(ByVal value As String)
            strFileName = value
        End Set
    End Property

    Public Property ReadType() As ReadTypes
        Get
            Return (intReadType)
        End Get
        Set(ByVal value As ReadTypes)
            intReadType = value
        End Set
    End Property

    Public Property ColorOption() As ColorOptions
        Get
            Return (intColorOption)
        End Get
        Set(ByVal value As ColorOptions)
            intColorOption = value
        End Set
    End Property

    Public Property EndorseCheck() As Boolean
        Get
            Return (m_EndorseCheck)
        End Get
        Set(ByVal value As Boolean)
            m_EndorseCheck = value
        End Set
    End Property

    Public Property EndorsementText() As String
        Get
            Return (m_EndorsementText)
        End Get
        Set(ByVal value As String)
            m_EndorsementText = value
        End Set
    End Property

    Public Property EndorsementFont() As EndorsementFonts
        Get
            Return (m_EndorsementFont)
        End Get
        Set(ByVal value As EndorsementFonts)
            m_EndorsementFont = value
        End Set
    End Property

    Public Property EndorsementStyle() As EndorsementStyles
        Get
            Return (m_EndorsementStyle)
        End Get
        Set(ByVal value As EndorsementStyles)
            m_EndorsementStyle = value
        End Set
    End Property

    Public Property FrontPrint() As Boolean
        Get
            Return (m_FrontPrint)
        End Get
        Set(ByVal value As Boolean)
            m_FrontPrint = value
        End Set
    End Property

    Public Property FrontText() As String
        Get
            Return (m_FrontText)
        End Get
        Set(ByVal value As String)
            m_FrontText = value
        End Set
    End Property

    Public Property FrontFont() As EndorsementFonts
        Get
            Return (m_FrontFont)
        End Get
        Set(ByVal value As EndorsementFonts)
            m_FrontFont = value
        End Set
    End Property

    Public Property FrontStyle() As EndorsementStyles
        Get
            Return (m_FrontStyle)
        End Get
        Set(ByVal value As EndorsementStyles)
            m_FrontStyle = value
        End Set
    End Property

    Public Property PrintRate() As Integer
        Get
            Return (m_PrintRate)
        End Get
        Set(ByVal value As Integer)
            ' Both bounds are accepted: 50 and 250 pass, while 49 or 251 throw and leave the
            ' previous rate in place.
            If value >= 50 And value <= 250 Then
                m_PrintRate = value
            Else
                Throw New ApplicationException("Invalid Value: Value must be between 50 and 250")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every open, close, query, scan and image fetch in this class uses this name. TestScanner is
    ''' the exception and takes its own parameter.
    ''' </summary>
    Public Property DeviceName() As String
        Get
            Return (strDeviceName)
        End Get
        Set(ByVal value As String)
            strDeviceName = value
        End Set
    End Property

    Public Property Result() As Results
        Get
            Return (intResult)
        End Get
        Set(ByVal value As Results)
            intResult = value
        End Set
    End Property

    ''' <summary>
    ''' Asks the native library for device names by 1-based index until a call returns anything but
    ''' MICR_ST_OK. The first failing index ends the list, and its code stays in LastErrorCode.
    ''' Example: devices at indexes 1 and 2 and a non-OK status at index 3 give a two-element array.
    ''' With no devices the result is an empty array, not Nothing.
    ''' </summary>
    Function GetAvailableDevices() As String()
        Try
            Dim AvailableDevices() As String
            Dim intReturn As Integer = 0
            Dim intDeviceIndex As Integer = 0
            ' ReDim with upper bound -1 makes a zero-length array, so GetUpperBound(0) + 1 is 0
            ' when the first name is added.
            ReDim AvailableDevices(-1)
            intDeviceIndex = 0
            Dim strName As String
            intReturn = 0
            Do While intReturn = MICR_ST_OK
                intDeviceIndex = intDeviceIndex + 1
                ' Each pass gets a fresh 200-space buffer, and Trim removes whatever padding the
                ' name did not fill.
                strName = Space(200)
                intReturn = MTMICRGetDevice(intDeviceIndex, strName)
                SetLastError(intReturn)
                strName = strName.Trim
                If (intReturn = MICR_ST_OK) Then
                    ' Names of zero or one character after trimming are skipped but do not stop
                    ' the loop.
                    If Len(strName) > 1 Then
                        ' Grows the array by one and keeps the names already in it; the new last
                        ' slot receives this name.
                        ReDim Preserve AvailableDevices(AvailableDevices.GetUpperBound(0) + 1)
                        AvailableDevices(AvailableDevices.GetUpperBound(0)) = strName.Trim
                    End If
                End If
            Loop

            Return AvailableDevices

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Asks for DeviceInfo and reports not ready when the query fails or returns a non-zero code,
    ''' or when its reply shows an empty manual feeder.
    ''' </summary>
    Public Function IsScannerReady() As Boolean
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Integer

            ' This reply buffer is 1024 nulls, smaller than the 4096 used by the other queries.
            ' The device name is also null-terminated explicitly here, unlike in the other
            ' methods.
            intBuffer = 1024
            strBuffer = StrDup(1024, Chr(0))
            intResult = 0

            ' An exception from the native call is turned into MICR_ST_UNKNOWN_ERROR, so the
            ' method reports not ready instead of passing that exception on.
            Try
                intResult = MTMICRQueryInfo(strDeviceName & Chr(0), "DeviceInfo", strBuffer, intBuffer)
                SetLastError(intResult)
            Catch ex As Exception
                intResult = MICR_ST_UNKNOWN_ERROR
            End Try

            If intResult = MICR_ST_OK Then
                'Get Paper Settings
                If strBuffer.Contains("<ManualFeeder>EMPTY</ManualFeeder>") = True Then
                    ' The test is a plain text search, so it matches only this exact element
                    ' spelling and case. Any other feeder value, or a reply without the element,
                    ' counts as ready.
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Closes, opens and closes the given device, so it reports whether an open succeeds and leaves
    ''' the device closed either way. Only the open's status reaches LastErrorCode, and any
    ''' exception yields False.
    ''' </summary>
    Public Function TestScanner(ByVal DeviceName As String) As Boolean
        Try
            Dim ReturnValue As Integer = 0
            ' Closing first means the open starts from a closed device. The return value of this
            ' close is not checked.
            MTMICRCloseDevice(DeviceName)
            ReturnValue = MTMICROpenDevice(DeviceName)
            SetLastError(ReturnValue)
            MTMICRCloseDevice(DeviceName)
            If ReturnValue = MICR_ST_OK Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the DeviceStatus XML and checks the ManualFeeder column of the first row. The value is
    ''' upper-cased before comparing, so "DocPresent" also matches. A non-OK status, unparsable XML,
    ''' or a missing table or column all return False.
    ''' </summary>
    Public Function IsCheckPresent() As Boolean
        Try

            Dim strResult As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strResult = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceStatus", strResult, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                ' The buffer was pre-filled with 4096 nulls. Removing them leaves only the XML
                ' text, since null characters are not valid in XML.
                strResult = strResult.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strResult)
                ' ReadXml infers tables from the element structure, so which table is Tables(0)
                ' depends on the shape of the reply.
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                ' ToUpper is resolved at run time on the Object that Item returns. A DBNull value
                ' raises an exception, which returns False.
                If ds.Tables(0).Rows(0).Item("ManualFeeder").ToUpper = "DOCPRESENT" Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same steps as IsCheckPresent, but it reads the IDFeeder column instead of ManualFeeder.
    ''' </summary>
    Public Function IsIDCardPresent() As Boolean
        Try
            Dim strResult As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strResult = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceStatus", strResult, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strResult = strResult.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strResult)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                If ds.Tables(0).Rows(0).Item("IDFeeder").ToUpper = "DOCPRESENT" Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the device named by DeviceName and records the open's status. A failed open is
    ''' followed by a close whose status is not recorded.
    ''' </summary>
    Public Function InitializeScanner() As Boolean
        Try
            Dim intResult As Integer = 0
            intResult = MTMICROpenDevice(strDeviceName)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                Return True
            Else
                MTMICRCloseDevice(DeviceName)
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the native close returns, whatever status it gives; that status is
    ''' still in LastErrorCode. It returns False only if the call throws.
    ''' </summary>
    Public Function CloseScanner() As Boolean
        Try
            Dim intResult As Integer = 0
            intResult = MTMICRCloseDevice(strDeviceName)
            SetLastError(intResult)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the whole DeviceStatus reply as a DataSet, or Nothing when the status is not OK.
    ''' Exceptions from the call or the XML parse are rethrown to the caller.
    ''' </summary>
    Public Function GetDeviceStatus() As DataSet
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceStatus", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                Return ds
            End If
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns one named column of the first DeviceStatus row. A non-OK status, a missing column, a
    ''' DBNull value or any other error gives "".
    ''' </summary>
    Public Function GetDeviceStatus(SettingName As String) As String
        Try

            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceStatus", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                ' Item returns an Object, which is converted implicitly to the String return type.
                Return ds.Tables(0).Rows(0).Item(SettingName)
            End If
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the DataSet overload of GetDeviceStatus, but it sends the DeviceUsage query.
    ''' </summary>
    Public Function GetDeviceUsage() As DataSet
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceUsage", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                Return ds
            End If
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the single-setting GetDeviceStatus, reading from the DeviceUsage reply.
    ''' </summary>
    Public Function GetDeviceUsage(SettingName As String) As String
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceUsage", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                Return ds.Tables(0).Rows(0).Item(SettingName)
            End If
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the DataSet overload of GetDeviceStatus, but it sends the DeviceCapabilities
    ''' query.
    ''' </summary>
    Public Function GetDeviceCapabilities() As DataSet
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceCapabilities", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                Return ds
            End If
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the single-setting GetDeviceStatus, reading from the DeviceCapabilities
    ''' reply.
    ''' </summary>
    Public Function GetDeviceCapabilities(SettingName As String) As String
        Try
            Dim strBuffer As String
            Dim intBuffer As Integer
            Dim intResult As Long = 0
            intBuffer = 4096
            strBuffer = StrDup(intBuffer, Chr(0))
            intResult = MTMICRQueryInfo(strDeviceName, "DeviceCapabilities", strBuffer, intBuffer)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                strBuffer = strBuffer.Replace(Chr(0), "")
                Dim reader As System.IO.StringReader
                Dim ds As DataSet = New DataSet
                reader = New System.IO.StringReader(strBuffer)
                ds.ReadXml(reader)
                reader.Close()
                reader.Dispose()
                Return ds.Tables(0).Rows(0).Item(SettingName)
            End If
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Runs one scan with the current properties and returns this instance. Callers must read
    ''' Result and MICRData afterwards, because a completed scan with no usable data still returns
    ''' normally. It throws ApplicationException when the native process call fails and rethrows any
    ''' other exception.
    ''' </summary>
    Public Function ProcessDocument() As CheckReader
        Try
            Dim udtTemp As New CheckReader.sMICRData
            Dim strOptions As String
            Dim intOptions As Integer
            Dim strDocInfo As String
            Dim intDocInfo As Integer
            Dim intReturn As Integer
            Dim strResult As String
            Dim intResultSize As Integer
            ' The options buffer is 8096 nulls, and intOptions carries its capacity. Every
            ' MTMICRSetValue and MTMICRSetIndexValue call below writes into this same buffer. Each
            ' call's status is overwritten by the next, and none of them reaches LastErrorCode.
            strOptions = StrDup(8096, Chr(0))
            intOptions = 8096
            intReturn = 0
            strResult = ""
            ' No local intResult is declared here, so this sets the field behind Result. Each
            ' document starts as Failed until one of the success branches below sets Success.
            intResult = Results.Failed
            'Get Check Ready
            If IsScannerReady() = False Then
                ' IsScannerReady also returns False for an empty feeder, so this close and reopen
                ' runs whenever the feeder reads EMPTY, not only when the device is closed. Both
                ' calls overwrite LastErrorCode.
                CloseScanner()
                InitializeScanner()
            End If
            'Set Options
            intReturn = MTMICRSetValue(strOptions, "Application", "Transfer", "HTTP", intOptions)
            ' Transfer and DocUnits are set for every read type; the Select below adds the keys
            ' specific to each type.
            intReturn = MTMICRSetValue(strOptions, "Application", "DocUnits", "ENGLISH", intOptions)
            Select Case Me.ReadType
                Case ReadTypes.Check
                    ' Two images for a check: the blocks below set index 1 to the FRONT side and
                    ' index 2 to BACK.
                    intReturn = MTMICRSetValue(strOptions, "ImageOptions", "Number", "2", intOptions)
                    ' BW gives BW colour with GROUP4 compression in TIF, HiResBW gives GRAY8 in
                    ' JPEG, and any other value gives COL24 in JPEG. All use 200x200, and only the
                    ' first two set FilterB.
                    If intColorOption = ColorOptions.BW Then
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 1, "BW", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 1, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 1, "GROUP4", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 1, "TIF", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FilterB", 1, "2", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 1, "FRONT", intOptions)
                    ElseIf intColorOption = ColorOptions.HiResBW Then
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 1, "GRAY8", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 1, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 1, "JPEG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 1, "JPG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FilterB", 1, "2", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 1, "FRONT", intOptions)
                    Else
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 1, "COL24", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 1, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 1, "JPEG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 1, "JPG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 1, "FRONT", intOptions)
                    End If
                    ' The back image repeats the same choice with index 2 and side BACK, so both
                    ' sides always share one format.
                    If intColorOption = ColorOptions.BW Then
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 2, "BW", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 2, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 2, "GROUP4", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 2, "TIF", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FilterB", 2, "2", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 2, "BACK", intOptions)
                    ElseIf intColorOption = ColorOptions.HiResBW Then
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 2, "GRAY8", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 2, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 2, "JPEG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 2, "JPG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FilterB", 2, "2", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 2, "BACK", intOptions)
                    Else
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 2, "COL24", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 2, "200x200", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 2, "JPEG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 2, "JPG", intOptions)
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 2, "BACK", intOptions)
                    End If
                    ' Back and front print text are written only when their flag is set. Font and
                    ' style go in as enum names such as "INTFONT1" or "BOLD".
                    If m_EndorseCheck = True Then
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintData", m_EndorsementText, intOptions)
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintFont", m_EndorsementFont.ToString, intOptions)
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintStyle", m_EndorsementStyle.ToString, intOptions)
                    End If
                    If m_FrontPrint = True Then
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintFrontData", m_FrontText, intOptions)
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintFrontFont", m_FrontFont.ToString, intOptions)
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintFrontStyle", m_FrontStyle.ToString, intOptions)
                    End If
                    ' The Endorse value follows the two flags: both set gives BOTH, only
                    ' EndorseCheck gives BACK, only FrontPrint gives FRONT, and neither gives NO.
                    ' PrintRate is written only when something will be printed. Example:
                    ' EndorseCheck True, FrontPrint False and PrintRate 150 write PrintRate "150"
                    ' and Endorse "BACK".
                    If m_EndorseCheck = True And m_FrontPrint = True Then
                        intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintRate", CStr(m_PrintRate), intOptions)
                        intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "Endorse", "BOTH", intOptions)
                    Else
                        If m_EndorseCheck = True Then
                            intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintRate", CStr(m_PrintRate), intOptions)
                            intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "Endorse", "BACK", intOptions)
                        Else
                            If m_FrontPrint = True Then
                                intReturn = MTMICRSetValue(strOptions, "Endorser", "PrintRate", CStr(m_PrintRate), intOptions)
                                intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "Endorse", "FRONT", intOptions)
                            Else
                                intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "Endorse", "NO", intOptions)
                            End If
                        End If
                    End If
                    ' The format code and the 5000 feed timeout are fixed values, sent unchanged
                    ' for both checks and IDs.
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "MICRFmtCode", "6200", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeedTimeout", "5000", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeed", "MANUAL", intOptions)

                ' An ID read takes one front image, turns MICR reading off and sets Endorse to NO
                ' whatever the endorsement properties say. BW gives GRAY8 and any other
                ' ColorOption gives COL24.
                Case ReadTypes.ID
                    intReturn = MTMICRSetValue(strOptions, "ImageOptions", "Number", "1", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "ReadMICR", "NO", intOptions)
                    intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageSide", 1, "FRONT", intOptions)
                    If Me.intColorOption = ColorOptions.BW Then
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 1, "GRAY8", intOptions)
                    Else
                        intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "ImageColor", 1, "COL24", intOptions)
                    End If
                    intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Resolution", 1, "200x200", intOptions)
                    intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "Compression", 1, "JPEG", intOptions)
                    intReturn = MTMICRSetIndexValue(strOptions, "ImageOptions", "FileType", 1, "JPG", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "Endorse", "NO", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "MICRFmtCode", "6200", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeedTimeout", "5000", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeed", "ID", intOptions)

                ' Stripe reads set only the feed source and timeout, and add no image keys to the
                ' buffer.
                Case ReadTypes.MSR
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeedTimeout", "5000", intOptions)
                    intReturn = MTMICRSetValue(strOptions, "ProcessOptions", "DocFeed", "MSR", intOptions)

            End Select

            ' DocInfo receives the scan results as text, which the MTMICRGetValue calls below
            ' search by section and key. It starts as 4096 nulls, with that capacity in
            ' intDocInfo.
            intDocInfo = 4096
            strDocInfo = StrDup(4096, Chr(0))
            'Process the check
            intReturn = MTMICRProcessCheck(strDeviceName, strOptions, strDocInfo, intDocInfo)
            ' Only the process call's status is recorded here. The exception thrown further down
            ' reports this code.
            SetLastError(intReturn)
            ' A 1024-character result buffer, refilled with nulls before each read so no text from
            ' an earlier key is left behind.
            intResultSize = 1024
            strResult = StrDup(intResultSize, Chr(0))
            If intReturn = MICR_ST_OK Then
                'Get Return Code
                intReturn = MTMICRGetValue(strDocInfo, "CommandStatus", "ReturnCode", strResult, intResultSize)
                'Get Firmware Version
                If Val(strResult) = MICR_ST_OK Then
                    strResult = StrDup(intResultSize, Chr(0))
                    intReturn = MTMICRGetValue(strDocInfo, "DeviceCapabilities", "Firmware", strResult, intResultSize)
                    'Read Settings into MICRData
                    udtTemp.FirmwareVersion = strResult.Replace(Chr(0), "")
                    Select Case Me.ReadType
                        Case ReadTypes.Check
                            strResult = StrDup(intResultSize, Chr(0))
                            ' Reads the raw MICR line, then the transit, account and serial number
                            ' fields, each with the buffer's null padding removed.
                            intReturn = MTMICRGetValue(strDocInfo, "DocInfo", "MICRRaw", strResult, intResultSize)
                            udtTemp.RawMICRData = strResult.Replace(Chr(0), "")
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "DocInfo", "MICRTransit", strResult, intResultSize)
                            udtTemp.RoutingNumber = strResult.Replace(Chr(0), "")
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "DocInfo", "MICRAcct", strResult, intResultSize)
                            udtTemp.AccountNumber = strResult.Replace(Chr(0), "")
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "DocInfo", "MICRSerNum", strResult, intResultSize)
                            udtTemp.CheckNumber = strResult.Replace(Chr(0), "")

                        ' ID reads set the check fields to empty strings rather than leaving them
                        ' Nothing.
                        Case ReadTypes.ID
                            'MICR Field Data, may not be valid.
                            udtTemp.RawMICRData = ""
                            udtTemp.RoutingNumber = ""
                            udtTemp.AccountNumber = ""
                            udtTemp.CheckNumber = ""
                        Case ReadTypes.MSR
                            ' The value left in each TrackData variable is that track's text with
                            ' nulls removed. RawMICRData joins the three with nothing between
                            ' them.
                            Dim TrackData1 As String = ""
                            Dim TrackData2 As String = ""
                            Dim TrackData3 As String = ""
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "MSRInfo", "TrackData1", strResult, intResultSize)
                            TrackData1 = TrackData1 + strResult.ToString() + vbNewLine
                            TrackData1 = strResult.Replace(Chr(0), "")
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "MSRInfo", "TrackData2", strResult, intResultSize)
                            TrackData2 = TrackData2 + strResult.ToString() + vbNewLine
                            TrackData2 = strResult.Replace(Chr(0), "")
                            strResult = StrDup(intResultSize, Chr(0))
                            intReturn = MTMICRGetValue(strDocInfo, "MSRInfo", "TrackData3", strResult, intResultSize)
                            TrackData3 = TrackData3 + strResult.ToString() + vbNewLine
                            TrackData3 = strResult.Replace(Chr(0), "")
                            udtTemp.RawMICRData = TrackData1 & TrackData2 & TrackData3
                    End Select
                End If

                'Set Image
                udtTemp.ImageS1 = GetImage(1, strDocInfo)
                ' Images are fetched for every read type once the process call succeeds, even when
                ' the ReturnCode test above failed. A side with no image gives Nothing.
                udtTemp.ImageS2 = GetImage(2, strDocInfo)
                ' Success rules differ by type: a check needs non-blank raw MICR text (Trim of
                ' Nothing gives ""), an ID needs a front image, and a stripe read always succeeds.
                ' A check without MICR text still stores its images in MICRData while Result stays
                ' Failed.
                If Me.ReadType = ReadTypes.Check Then
                    If Trim(udtTemp.RawMICRData) = "" Then
                        intResult = Results.Failed
                    Else
                        intResult = Results.Success
                    End If
                    udtTemp.ImageS1 = ConvertImageToBiTonal(udtTemp.ImageS1)
                    udtTemp.ImageS2 = ConvertImageToBiTonal(udtTemp.ImageS2)
                    MICRData = udtTemp
                ElseIf Me.ReadType = ReadTypes.ID Then
                    ' With no front image, Result stays Failed and MICRData keeps whatever the
                    ' previous scan stored.
                    If Not IsNothing(udtTemp.ImageS1) Then
                        intResult = Results.Success
                        MICRData = udtTemp
                    End If
                ElseIf Me.ReadType = ReadTypes.MSR Then
                    intResult = Results.Success
                    MICRData = udtTemp
                End If
                ' Returned for every read type, successful or not, so the caller has to test
                ' Result.
                Return Me
            End If
            intResultSize = 1024
            intReturn = MTMICRGetValue(strDocInfo, "CommandStatus", "ReturnCode", strResult, intResultSize)
            ' Reached only when MTMICRProcessCheck returned a non-OK code. LastErrorCode still
            ' holds that code, because SetLastError has not been called since.
            Throw New ApplicationException("There was an error reading from your device" & vbNewLine & "   Device Code: " & LastErrorCode & " - " & LastErrorString)


        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the side's ImageSize and ImageURL from DocInfo by index (1 or 2), asks the native
    ''' library for the image bytes and decodes them into an Image. It returns Nothing when the size
    ''' query is not OK, the size is zero, or the fetch is not OK; other exceptions are rethrown.
    ''' </summary>
    Private Function GetImage(Side As Integer, strDocInfo As String) As Image
        Try
            Dim intResult As Integer = 0
            Dim strResult As String = ""
            Dim intResultSize As Integer = 1024
            intResult = 0
            strResult = StrDup(intResultSize, Chr(0))
            intResult = MTMICRGetIndexValue(strDocInfo, "ImageInfo", "ImageSize", Side, strResult, intResultSize)
            SetLastError(intResult)
            If intResult = MICR_ST_OK Then
                Dim intImageSize As Integer
                ' CBool treats a numeric zero as False, so a side reported with size 0 returns
                ' Nothing without any fetch.
                If CBool(strResult) Then
                    intImageSize = CInt(Val(strResult))
                    ' The image buffer is a string of exactly ImageSize nulls, and intImageSize
                    ' passes that capacity to the native call.
                    Dim strImageBuffer As String = StrDup(intImageSize, Chr(0))
                    ' Resets the size to the full 1024 capacity before the URL is read into the
                    ' same strResult buffer.
                    intResultSize = 1024
                    intResult = MTMICRGetIndexValue(strDocInfo, "ImageInfo", "ImageURL", Side, strResult, intResultSize)
                    ' The ImageURL text read from DocInfo is passed as the image identifier.
                    intResult = MTMICRGetImage(DeviceName, strResult, strImageBuffer, intImageSize)
                    If intResult = MICR_ST_OK Then
                        Dim fileno As Integer
                        fileno = FreeFile()
                        ' GetTempFileName creates an empty file and returns its full path.
                        ' Combining that rooted path with the temp folder returns the same path.
                        Dim strTempFile As String = System.IO.Path.GetTempFileName
                        strTempFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), strTempFile)
                        ' FilePut in Binary mode writes the string's characters as bytes without a
                        ' length prefix, so the filled buffer becomes the file's contents.
                        FileOpen(fileno, strTempFile, OpenMode.Binary, OpenAccess.Write)
                        FilePut(fileno, strImageBuffer)
                        FileClose(fileno)
                        ' Loading through a MemoryStream of the file's bytes leaves the temp file
                        ' unlocked, so it can be deleted. The stream stays open because GDI+ needs
                        ' it for the image's lifetime.
                        Dim tmpimg As Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(strTempFile)))
                        If IO.File.Exists(strTempFile) Then
                            ' A failed delete is ignored; the image is already in memory and is
                            ' still returned.
                            Try
                                IO.File.Delete(strTempFile)
                            Catch ex As Exception
                            End Try
                        End If
                        Return tmpimg
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Function ConvertImageToBiTonal(src As Bitmap) As Image
        Try
            Return src
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens SubKey read-only under RootKey and returns the named value as an Object, or Nothing
    ''' when that value does not exist. A missing subkey leaves regSubKey as Nothing, and the
    ''' exception that follows returns "", like any other error.
    ''' </summary>
    Public Function GetRegistryValue(RootKey As Microsoft.Win32.RegistryKey, SubKey As String, KeyName As String)
        Try
            Dim regSubKey As Microsoft.Win32.RegistryKey = RootKey.OpenSubKey(SubKey, False)
            Dim regValue As Object = regSubKey.GetValue(KeyName)
            regSubKey.Close()
            Return regValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Stores the code in LastErrorCode and its text from GetErrorCodeDescription. The parameter is
    ''' a String, so integer codes are converted to text and back on the way.
    ''' </summary>
    Private Sub SetLastError(ErrorCode As String)
        Me.LastErrorCode = ErrorCode
        Me.LastErrorString = GetErrorCodeDescription(ErrorCode)
    End Sub

End Class
