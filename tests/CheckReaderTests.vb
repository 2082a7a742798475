Imports ZaldaLia

''' <summary>
''' CheckReader on the stand-in device library (stubs/mtxmlmcr, device MICR1), whose feeder holds
''' the document written to the file that MTXMLMCR_FEEDER names (scripts/test.sh sets both up).
''' </summary>
Public Class CheckReaderTests
    ''' <summary>
    ''' ProcessDocument returns the text after "MICR=" as RawMICRData and splits it into fields. In
    ''' this layout the routing number sits between the T symbols, the account number comes before
    ''' U, and the check number is the trailing field: 021000021, 123456789 and 1001.
    ''' </summary>
    Private Const CheckLine As String = "MICR=T021000021T 123456789U 1001"

    ''' <summary>
    ''' WriteAllLines replaces the whole file, so each call sets exactly what the feeder holds.
    ''' Feed() with no lines leaves the file empty, which the reader treats as an empty feeder.
    ''' </summary>
    Private Shared Sub Feed(ByVal ParamArray lines() As String)
        File.WriteAllLines(Environment.GetEnvironmentVariable("MTXMLMCR_FEEDER"), lines)
    End Sub

    ''' <summary>
    ''' Fails the test at once if the device cannot be opened, so the later asserts never run
    ''' against a closed reader.
    ''' </summary>
    Private Shared Function OpenReader() As CheckReader
        Dim reader As New CheckReader With {.DeviceName = "MICR1"}
        Assert.True(reader.InitializeScanner())
        Return reader
    End Function

    <Fact>
    Public Sub ListsAndTestsDevices()
        Dim reader As New CheckReader
        ' The device list must equal this one-element array, so exactly one device may be
        ' configured.
        Assert.Equal(New String() {"MICR1"}, reader.GetAvailableDevices())
        Assert.True(reader.TestScanner("MICR1"))
        Assert.False(reader.TestScanner("NOSUCH"))
    End Sub

    <Fact>
    Public Sub InitializesIsReadyAndCloses()
        Dim reader As New CheckReader With {.DeviceName = "MICR1"}
        ' Closing a reader that was never opened must not throw; the result is not checked, and
        ' the call only puts the reader in a known closed state.
        reader.CloseScanner()
        Assert.False(reader.IsScannerReady())
        Assert.True(reader.InitializeScanner())
        Assert.True(reader.IsScannerReady())
        Assert.True(reader.CloseScanner())
        Assert.False(reader.IsScannerReady())
        Dim other As New CheckReader With {.DeviceName = "NOSUCH"}
        Assert.False(other.InitializeScanner())
        ' A failed InitializeScanner returns False and leaves the reason in LastErrorCode.
        Assert.Equal(CheckReader.MICR_ST_DEVICE_NOT_FOUND, other.LastErrorCode)
    End Sub

    <Fact>
    Public Sub FindsCheckOrIDCardInFeeder()
        Dim reader = OpenReader()
        Feed(CheckLine)
        ' Presence follows the feeder file: a MICR line counts as a check, a Track1 line counts as
        ' an ID card, and an empty file counts as neither.
        Assert.True(reader.IsCheckPresent())
        Assert.False(reader.IsIDCardPresent())
        Feed("Track1=%B4111111111111111^DOE/JANE^2512101?")
        Assert.False(reader.IsCheckPresent())
        Assert.True(reader.IsIDCardPresent())
        Feed()
        Assert.False(reader.IsCheckPresent())
        Assert.False(reader.IsIDCardPresent())
    End Sub

    <Fact>
    Public Sub ReadsStatusUsageAndCapabilities()
        Dim reader = OpenReader()
        Feed(CheckLine)
        ' With no argument each query returns a DataSet whose named table has one row, one column
        ' per setting. With a name it returns that one value as a string, and "" for a name it
        ' does not know.
        Assert.Equal("DOCPRESENT", CStr(reader.GetDeviceStatus().Tables("DeviceStatus").Rows(0)("ManualFeeder")))
        Assert.Equal("EMPTY", reader.GetDeviceStatus("IDFeeder"))
        Assert.Equal("", reader.GetDeviceStatus("NoSuchSetting"))
        Assert.True(reader.GetDeviceUsage().Tables("DeviceUsage").Columns.Contains("ChecksRead"))
        Assert.True(IsNumeric(reader.GetDeviceUsage("CardsRead")))
        Assert.Equal("", reader.GetDeviceUsage("NoSuchSetting"))
        Assert.Equal("YES", CStr(reader.GetDeviceCapabilities().Tables("DeviceCapabilities").Rows(0)("MICR")))
        Assert.Equal("NO", reader.GetDeviceCapabilities("ImageTransfer"))
        Assert.Equal("", reader.GetDeviceCapabilities("NoSuchSetting"))
    End Sub

    <Fact>
    Public Sub ProcessesCheckWithEndorsements()
        Dim reader = OpenReader()
        ' Reads the print counters first because the device may already have counted prints, so
        ' the checks below compare against these starting values.
        Dim front = CInt(reader.GetDeviceUsage("FrontPrints")), back = CInt(reader.GetDeviceUsage("BackPrints"))
        Feed(CheckLine)
        reader.ReadType = CheckReader.ReadTypes.Check
        reader.EndorseCheck = True
        reader.EndorsementText = "FOR DEPOSIT ONLY"
        reader.FrontPrint = True
        reader.FrontText = "PAID"
        reader.PrintRate = 150
        Dim data = reader.ProcessDocument().MICRData
        Assert.Equal(CheckReader.Results.Success, reader.Result)
        Assert.Equal("T021000021T 123456789U 1001", data.RawMICRData)
        Assert.Equal({"021000021", "123456789", "1001"}, {data.RoutingNumber, data.AccountNumber, data.CheckNumber})
        Assert.Equal(reader.GetDeviceCapabilities("Firmware"), data.FirmwareVersion)
        Assert.Null(data.ImageS1)
        ' With both EndorseCheck and FrontPrint on, one processed check raises each counter by
        ' exactly one.
        Assert.Equal({front + 1, back + 1}, {CInt(reader.GetDeviceUsage("FrontPrints")), CInt(reader.GetDeviceUsage("BackPrints"))})
        ' Front only, and the check number in the field before the routing number.
        reader.EndorseCheck = False
        ' Here the check number sits in the U-delimited field before the routing field, and the
        ' account keeps its dash. FrontPrint is still on from the first pass, so front prints rise
        ' again while back prints stay at +1.
        Feed("MICR=U2002U T011000015T 987-654U")
        data = reader.ProcessDocument().MICRData
        Assert.Equal({"011000015", "987-654", "2002"}, {data.RoutingNumber, data.AccountNumber, data.CheckNumber})
        Assert.Equal({front + 2, back + 1}, {CInt(reader.GetDeviceUsage("FrontPrints")), CInt(reader.GetDeviceUsage("BackPrints"))})
    End Sub

    <Fact>
    Public Sub ProcessesMagstripeCard()
        Dim reader = OpenReader()
        Feed("Track1=%B4111111111111111^DOE/JANE^2512101?", "Track2=;4111111111111111=2512101?")
        reader.ReadType = CheckReader.ReadTypes.MSR
        Dim data = reader.ProcessDocument().MICRData
        Assert.Equal(CheckReader.Results.Success, reader.Result)
        ' For MSR reads the text after each "TrackN=" is joined with no separator and returned in
        ' RawMICRData.
        Assert.Equal("%B4111111111111111^DOE/JANE^2512101?;4111111111111111=2512101?", data.RawMICRData)
    End Sub

    <Fact>
    Public Sub ProcessingEmptyFeederThrowsDeviceError()
        ' Left closed: ProcessDocument opens the device itself.
        Dim reader As New CheckReader With {.DeviceName = "MICR1"}
        reader.CloseScanner()
        Feed()
        ' ProcessDocument opens the device on its own. With an empty feeder it throws with the
        ' device code in the message, but it sets Result to Failed first, so a caller that catches
        ' the exception can still read it.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() reader.ProcessDocument())
        Assert.Contains("Device Code: 15 - No Checks to Process", ex.Message)
        Assert.Equal(CheckReader.Results.Failed, reader.Result)
    End Sub

    <Fact>
    Public Sub RefusesPrintRateOutside50To250()
        Dim reader As New CheckReader
        reader.PrintRate = 50
        reader.PrintRate = 250
        ' The limits 50 and 250 are inclusive. A rejected value throws and leaves the last
        ' accepted value, 250, in place.
        Assert.Throws(Of ApplicationException)(Sub() reader.PrintRate = 49)
        Assert.Throws(Of ApplicationException)(Sub() reader.PrintRate = 251)
        Assert.Equal(250, reader.PrintRate)
    End Sub
End Class
