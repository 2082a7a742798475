Imports System.Globalization
Imports PeldaLin

' Every test shares one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The library's data helper on the MariaDB that scripts/db.sh started, read from the same settings.
''' </summary>
Public Module Db
    Public Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        If String.IsNullOrEmpty(value) Then Return defaultValue
        Return value
    End Function

    Public Function LoginInfo() As PeldaLinHelper.eLoginInfo
        Dim info As New PeldaLinHelper.eLoginInfo
        info.Server = "127.0.0.1"
        info.ServerPort = CInt(Setting("ZALDALIA_DB_PORT", "3307"))
        info.Database = Setting("ZALDALIA_DB_NAME", "zaldalia")
        info.UserName = Setting("ZALDALIA_DB_USER", "zaldalia")
        info.Password = Setting("ZALDALIA_DB_PASSWORD", "zaldalia")
        info.DatabaseType = PeldaLinHelper.eDataBaseType.MYSQL
        Return info
    End Function

    ''' <summary>
    ''' A connected helper under en-US, with the named tables emptied.
    ''' </summary>
    Public Function Connect(ByVal ParamArray tables() As String) As PeldaLinHelper
        CultureInfo.CurrentCulture = New CultureInfo("en-US")
        Dim data As New PeldaLinHelper
        data.LoginInfo = LoginInfo()
        data.DataBaseType = PeldaLinHelper.eDataBaseType.MYSQL
        For Each table As String In tables
            If Not data.ExecuteNonQuery(data.GetConnectionString, "DELETE FROM " & table) Then Throw data.LastDataError.GetException
        Next
        Return data
    End Function

    ''' <summary>
    ''' Runs a step under a culture that writes decimals with a comma (de-DE), then goes back to en-US.
    ''' </summary>
    Public Sub UnderCommaCulture(ByVal action As Action)
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Try
            action()
        Finally
            CultureInfo.CurrentCulture = New CultureInfo("en-US")
        End Try
    End Sub

    ''' <summary>
    ''' Two clerks at once, each adding 100 records through add, which gives the number the record got;
    ''' all the numbers, in order.
    ''' </summary>
    Public Function NumbersOfTwoClerks(ByVal add As Func(Of Integer)) As Integer()
        Dim numbers As New Concurrent.ConcurrentBag(Of Integer)
        Dim clerk = Sub()
                        For i As Integer = 1 To 100
                            numbers.Add(add())
                        Next
                    End Sub
        Task.WaitAll(Task.Factory.StartNew(clerk, TaskCreationOptions.LongRunning), Task.Factory.StartNew(clerk, TaskCreationOptions.LongRunning))
        Return numbers.OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' A real image for the image properties: a square of one colour.
    ''' </summary>
    Public Function Picture(ByVal colour As Color, Optional ByVal size As Integer = 8) As Bitmap
        Dim b As New Bitmap(size, size)
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(colour)
        End Using
        Return b
    End Function
End Module
