Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

''' <summary>
''' Class that is used to execute DataBase Calls
''' </summary>
''' <remarks>
''' Creation date: 3-5-2005
''' </remarks>
<Guid("358E593B-27C2-484f-937E-CA9FAAEB6A4D"), _
    ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class PeldaLinHelper
    ''' <summary>Default DATABASE TYPE</summary>
    ''' <remarks>Upon instantiation this default will be overruled</remarks>
    Enum eDataBaseType
        ''' <summary>
        ''' These numeric values are fixed. Any value outside them falls into the SQL Server
        ''' branch of every Execute method.
        ''' </summary>
        SQL2K = 1
        SQL2005 = 2
        MSACCESS = 3
        ORACLE = 4
        MYSQL = 5
        ACCESS2K7 = 6
        SQL2008 = 7
    End Enum

    ''' <summary>
    ''' Login information used for getting the correct connection string depending on the DatabaseType.
    ''' </summary>
    ''' <remarks>
    ''' Creation date: 3-5-2005
    ''' </remarks>
    Structure eLoginInfo
        ''' <summary>Server</summary>
        ''' <remarks>The address of the Database server. <br />BV: 192.168.0.90</remarks>
        Dim Server As String

        ''' <summary>DataBase Name</summary>
        ''' <remarks>The name of the database.</remarks>
        Dim Database As String

        ''' <summary>UserName</summary>
        ''' <remarks>Username for the specified DAATBASE</remarks>
        Dim UserName As String

        ''' <summary>Password</summary>
        ''' <remarks>Password for the specified Username </remarks>
        Dim Password As String

        ''' <summary>DataBase TYPE</summary>
        ''' <remarks>The DataBase TYPE needs te be one of the eDataBaseType values</remarks>
        Dim DatabaseType As eDataBaseType

        ''' <summary>Connection Method</summary>
        ''' <remarks>When using a TRUSTED CONNECTION, the USERNAME <br />and PASSWORD will still be used for logging purposed<br />only. The UserName/Password fields should be empty<br />in WindowsXP environment!</remarks>
        Dim UseTrustedConnection As Boolean
        ''' <summary>
        ''' Server Port
        ''' </summary>
        Dim ServerPort As Integer
    End Structure


    Private udtLoginInfo As eLoginInfo
    Private intDataBaseType As Integer
    Private intCommandTimeOut As Integer
    Private oLastDataError As DataError

    ''' <summary>
    ''' eLoginInfo is a structure, so the getter returns a copy. Changing a field on that copy
    ''' does not change the stored value, so build a whole eLoginInfo and assign it.
    ''' </summary>
    Public Property LoginInfo() As eLoginInfo
        Get
            Return udtLoginInfo
        End Get
        Set(ByVal Value As eLoginInfo)
            udtLoginInfo = Value
        End Set
    End Property

    Public Property DataBaseType() As eDataBaseType
        Get
            Return intDataBaseType
        End Get
        Set(ByVal Value As eDataBaseType)
            intDataBaseType = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is in seconds and is used as both the command timeout and, in TestConnection,
    ''' the SQL Server connect timeout. A value of 0 means no limit for commands.
    ''' </summary>
    Public Property CommandTimeOut() As Integer
        Get
            Return intCommandTimeOut
        End Get
        Set(ByVal Value As Integer)
            intCommandTimeOut = Value
        End Set
    End Property

    ''' <summary>
    ''' Each failure overwrites this value and a success never clears it. It only describes the
    ''' most recent failure, which may be older than the last call.
    ''' </summary>
    Public Property LastDataError() As DataError
        Get
            Return oLastDataError
        End Get
        Set(ByVal Value As DataError)
            oLastDataError = Value
        End Set
    End Property

    ''' <summary>
    ''' Test the connection to the database based on the set LOGIN INFO
    ''' </summary>
    ''' <returns>Returns true if database connection is successful. If there's any Exception it will return False</returns>
    ''' <remarks>Any Error information will be loaded into the LastDataError object for debugging purposed</remarks>
    ''' <example>If objHelper.testconnection Then
    '''    'Connection is successfull
    ''' Else
    '''    'No connection, no access! -> debugging possible with LastDataError
    '''    'Handle it from here.
    ''' End if
    ''' </example>
    Public Function TestConnection() As Boolean
        Dim connstr As String = GetConnectionString()
        Dim oConn
        ' The provider is chosen from LoginInfo.DatabaseType, not from the DataBaseType
        ' property. The same rule holds in every Execute method.
        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.MYSQL
                oConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
            Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                oConn = New OleDb.OleDbConnection(connstr)
            Case eDataBaseType.ORACLE
                oConn = New OleDb.OleDbConnection(connstr)
            Case Else
                ' SQL Server only. Pooling is turned off so Open must make a new physical
                ' connection instead of reusing a pooled one. The command timeout doubles as
                ' the connect timeout: with the default 30 this appends
                ' ";pooling=false;Connection Timeout=30;". The leading ";" is needed because
                ' the SQL Server strings end without one.
                connstr = connstr & ";pooling=false;Connection Timeout=" & intCommandTimeOut & ";"
                oConn = New SqlClient.SqlConnection(connstr)
        End Select

        Try
            oConn.Open()
            oConn.Close()
            oConn.Dispose()
            Return True
        Catch ex As Exception
            oLastDataError = New DataError(ex)
            ' If Open itself failed, the state is Closed and no cleanup is attempted.
            If oConn.State = ConnectionState.Open Then
                oConn.Close()
                oConn.Dispose()
            End If
            Return False
        End Try
    End Function

    Public Function ExecuteDataset(ByVal connstr As String, ByVal sql As String) As DataSet
        Return ExecuteDataset(connstr, sql, "DefaultDataSetName", 0, 0, "Default")
    End Function

    Public Function ExecuteDataset(ByVal connstr As String, ByVal sql As String, ByVal StartRecord As Integer, ByVal MaxRecords As Integer) As DataSet
        Return ExecuteDataset(connstr, sql, "DefaultDataSetName", StartRecord, MaxRecords, "Default")
    End Function

    Public Function ExecuteDataset(ByVal connstr As String, ByVal sql As String, ByVal DataSetName As String) As DataSet
        Return ExecuteDataset(connstr, sql, DataSetName, 0, 0, "Default")
    End Function

    ''' <param name="Parameters">Name/value pairs of the query's parameters, such as "@ID", strID</param>
    Public Function ExecuteDataset(ByVal connstr As String, ByVal sql As String, ByVal DataSetName As String, ByVal StartRecord As Integer, ByVal MaxRecords As Integer, ByVal SourceTable As String, ByVal ParamArray Parameters() As Object) As DataSet
        ' An exception from ConvertSQLSyntax is thrown before the Try, so it reaches the
        ' caller. It does not set LastDataError.
        sql = Me.ConvertSQLSyntax(sql)
        Dim objConn As Object
        Dim oAdapter
        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                Dim Con As New OleDb.OleDbConnection(connstr)
                oAdapter = New OleDb.OleDbDataAdapter(sql, Con)
                Con.Open()
                objConn = Con
            Case eDataBaseType.ORACLE
                Dim Con As New OleDb.OleDbConnection(connstr)
                oAdapter = New OleDb.OleDbDataAdapter(sql, Con)
                Con.Open()
                objConn = Con
            Case eDataBaseType.MYSQL
                Dim Con As New MySql.Data.MySqlClient.MySqlConnection(connstr)
                oAdapter = New MySql.Data.MySqlClient.MySqlDataAdapter(sql, Con)
                ' The MySQL connection is left closed here. Fill opens a closed connection
                ' itself and closes it again when done.
                objConn = Con
            Case Else
                Dim Con As New System.Data.SqlClient.SqlConnection(connstr)
                oAdapter = New SqlClient.SqlDataAdapter(sql, Con)
                Con.Open()
                objConn = Con
        End Select

        Dim oDataset As New DataSet(DataSetName)
        oAdapter.SelectCommand.CommandTimeout = intCommandTimeOut
        For i As Integer = 0 To Parameters.Length - 2 Step 2
            oAdapter.SelectCommand.Parameters.AddWithValue(Parameters(i), Parameters(i + 1))
        Next
        Try
            ' MySQL's text protocol escapes values with backslashes, which NO_BACKSLASH_ESCAPES
            ' reads as plain text; a prepared statement sends them apart from the SQL.
            If Parameters.Length > 0 And udtLoginInfo.DatabaseType = eDataBaseType.MYSQL Then
                objConn.Open()
                oAdapter.SelectCommand.Prepare()
            End If
            ' StartRecord is zero-based and MaxRecords 0 means all remaining rows. StartRecord
            ' 20 with MaxRecords 10 gives rows 21 to 30. Skipped rows are still read from the
            ' server and discarded.
            oAdapter.Fill(oDataset, StartRecord, MaxRecords, SourceTable)
            oAdapter.Dispose()
            objConn.Close()
            Return oDataset
        Catch ex As Exception
            ' HelpLink carries the converted SQL into DataError. Unlike the other Execute
            ' methods, this one rethrows instead of returning a failure value.
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            oAdapter.Dispose()
            objConn.Close()
            objConn.Dispose()
            Throw ex
        End Try
    End Function

    Public Function ExecuteReader(ByVal connstr As String, ByVal sql As String) As IDataReader
        sql = Me.ConvertSQLSyntax(sql)
        Dim objCmd
        Dim objConn As Object

        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                objConn = New OleDb.OleDbConnection(connstr)
                objCmd = New OleDb.OleDbCommand(sql, objConn)
            Case eDataBaseType.ORACLE
                objConn = New OleDb.OleDbConnection(connstr)
                objCmd = New OleDb.OleDbCommand(sql, objConn)
            Case eDataBaseType.MYSQL
                objConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
                objCmd = New MySql.Data.MySqlClient.MySqlCommand(sql, objConn)
            Case Else
                objConn = New SqlClient.SqlConnection(connstr)
                objCmd = New SqlClient.SqlCommand(sql, objConn)
        End Select

        Try
            objConn.Open()
            objCmd.CommandTimeout = intCommandTimeOut
            ' The connection is closed when the caller closes the reader
            Dim myReader As IDataReader = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
            objCmd.Dispose()
            Return myReader
        Catch ex As Exception
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            objCmd.Dispose()
            ' Close only runs when Open succeeded; Dispose always runs.
            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If
            objConn.Dispose()
            ' On failure this returns Nothing instead of throwing, so callers must check it
            ' before reading.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Execute a SQL statement
    ''' </summary>
    ''' <param name="connstr">Full Connection String to Database</param>
    ''' <param name="sql">SQL statement to execute</param>
    ''' <returns>Boolean: Returns true if disis is successful. if not successful, returns false</returns>
    ''' <remarks>
    ''' Creation date: 4-5-2005<br />
    ''' Updated      : 25-5-2005<br /> Added exception handling to provide debugging options.
    ''' </remarks>
    ''' <example>The ExecuteNonQuery statement can be used to execute an update statement as well.
    ''' <example>If Not objhelper.ExecuteNonQuery(ConnString,SqlString) Then
    '''        'Some error has occurred
    '''        Dim objException as DataError
    '''        objException = objhelper.LastDataError
    '''        'See Remarks section in class DataError
    '''    Else
    '''        'Sql statement completed without exception -> records might have been changed.
    '''    End If.</example></example>
    Public Function ExecuteNonQuery(ByVal connstr As String, ByVal sql As String) As Boolean
        sql = Me.ConvertSQLSyntax(sql)
        Dim objCmd
        Dim objConn As Object

        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                objConn = New OleDb.OleDbConnection(connstr)
                objCmd = New OleDb.OleDbCommand(sql, objConn)
            Case eDataBaseType.ORACLE
                objConn = New OleDb.OleDbConnection(connstr)
                objCmd = New OleDb.OleDbCommand(sql, objConn)
            Case eDataBaseType.MYSQL
                objConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
                objCmd = New MySql.Data.MySqlClient.MySqlCommand(sql, objConn)
            Case Else
                objConn = New SqlClient.SqlConnection(connstr)
                objCmd = New SqlClient.SqlCommand(sql, objConn)
        End Select

        Try
            objConn.Open()
            objCmd.CommandTimeout = intCommandTimeOut
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objConn.Close()
            objConn.Dispose()
            Return True
        Catch ex As Exception
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            objCmd.Dispose()
            If objConn.state = ConnectionState.Open Then
                objConn.close()
            End If
            objConn.Dispose()
            ' Failures never throw from here. The caller must read LastDataError to learn the
            ' cause.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Executes a SQL command and returns the first Value of the first row
    ''' </summary>
    ''' <param name="connstr">Full Connection String to Database</param>
    ''' <param name="sql">SQL statement to execute</param>
    ''' <returns>Returns the first value of the first row, zero length string or nothing</returns>
    ''' <remarks>
    ''' Creation date: 4-5-2005
    ''' </remarks>
    Public Function ExecuteScalar(ByVal connstr As String, ByVal sql As String) As Object
        Dim objCmd = Nothing
        Dim objConn As Object = Nothing
        Try
            sql = Me.ConvertSQLSyntax(sql)

            Select Case udtLoginInfo.DatabaseType
                Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                    objConn = New OleDb.OleDbConnection(connstr)
                    objCmd = New OleDb.OleDbCommand(sql, objConn)
                Case eDataBaseType.ORACLE
                    objConn = New OleDb.OleDbConnection(connstr)
                    objCmd = New OleDb.OleDbCommand(sql, objConn)
                Case eDataBaseType.MYSQL
                    objConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
                    objCmd = New MySql.Data.MySqlClient.MySqlCommand(sql, objConn)
                Case Else
                    objConn = New SqlClient.SqlConnection(connstr)
                    objCmd = New SqlClient.SqlCommand(sql, objConn)
            End Select

            objConn.Open()
            objCmd.CommandTimeout = intCommandTimeOut
            Dim scalarObj As Object = objCmd.ExecuteScalar
            objCmd.Dispose()
            objConn.Close()
            objConn.Dispose()
            ' Callers can tell three results apart. "" means the query returned no rows,
            ' DBNull.Value means the first cell was NULL, and Nothing means an error was
            ' stored in LastDataError.
            If scalarObj Is Nothing Then scalarObj = ""
            Return scalarObj
        Catch ex As Exception
            ' Everything including the syntax conversion is inside this Try, so any failure
            ' gives Nothing plus LastDataError.
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            If Not IsNothing(objCmd) Then objCmd.Dispose()
            If Not IsNothing(objConn) Then objConn.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Executes a stored procedure with a @Return variable as an INT.<br />
    '''  Stored procedure should at least contain:<br />
    '''  RETURN(@Error) -> initialize @error to 0 or higher
    ''' </summary>
    ''' <param name="connstr">Full Connection String to Database</param>
    ''' <param name="sql">The name of the stored procedure</param>
    ''' <returns>Returns return value @Return, or Nothing if there was an error</returns>
    ''' <remarks>
    ''' Creation date: 4-5-2005
    ''' </remarks>
    Public Function ExecuteCommand(ByVal connstr As String, ByVal sql As String) As Object
        Dim objCmd = Nothing
        Dim objConn As Object = Nothing
        Try
            sql = Me.ConvertSQLSyntax(sql)
            Dim objPr

            Select Case udtLoginInfo.DatabaseType
                Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                    objConn = New OleDb.OleDbConnection(connstr)
                    objCmd = New OleDb.OleDbCommand
                Case eDataBaseType.ORACLE
                    objConn = New OleDb.OleDbConnection(connstr)
                    objCmd = New OleDb.OleDbCommand
                Case eDataBaseType.MYSQL
                    objConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
                    objCmd = New MySql.Data.MySqlClient.MySqlCommand
                Case Else
                    objConn = New SqlClient.SqlConnection(connstr)
                    objCmd = New SqlClient.SqlCommand
            End Select

            objConn.Open()
            objCmd.Connection = objConn
            objCmd.CommandText = sql
            ' sql holds the procedure name. ConvertSQLSyntax only rewrites text containing
            ' "SELECT TOP", so a name passes through unchanged.
            objCmd.CommandType = CommandType.StoredProcedure
            objCmd.CommandTimeout = intCommandTimeOut

            ' The parameter is the procedure's RETURN value, so the procedure must end with
            ' RETURN(@Error) or similar.
            objPr = objCmd.Parameters.Add("@Return", SqlDbType.Int)
            objPr.Direction = ParameterDirection.ReturnValue
            objCmd.ExecuteNonQuery()

            ' The return value is only filled in after ExecuteNonQuery has completed, so read
            ' it after execution.
            Dim returnObj As Object = objCmd.Parameters.Item("@Return").Value
            objCmd.Dispose()
            objConn.close()
            objConn.Dispose()

            Return returnObj
        Catch ex As Exception
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            If Not IsNothing(objCmd) Then objCmd.Dispose()
            If Not IsNothing(objConn) Then objConn.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Execute a binary insert in the db
    ''' </summary>
    ''' <param name="connstr">Full Connection String to Database</param>
    ''' <param name="sql">SQL statement to execute. Use @Image as variable in ACCESS.</param>
    ''' <param name="variable">Variable Name Used in Statement. (@Image in most cases)</param>
    ''' <param name="data">Data to add as System.Byte()</param>
    ''' <returns>Returns True if Successful, false if there was an error.</returns>
    ''' <remarks>
    ''' Creation date: 4-5-2005
    ''' </remarks>
    Public Function ExecuteBinaryInsert(ByVal connstr As String, ByVal sql As String, ByVal variable As String, ByVal data() As Byte) As Object
        Dim objCmd = Nothing
        Dim objConn As Object = Nothing
        Try
            sql = Me.ConvertSQLSyntax(sql)
            Dim objPr

            Select Case udtLoginInfo.DatabaseType
                Case eDataBaseType.MSACCESS, eDataBaseType.ACCESS2K7
                    objConn = New System.Data.OleDb.OleDbConnection(connstr)
                    objCmd = New System.Data.OleDb.OleDbCommand(sql, objConn)
                    ' The parameter size is the array length. A Nothing array fails at
                    ' data.Length inside the Try, so it is reported as False.
                    objPr = New System.Data.OleDb.OleDbParameter(variable, System.Data.OleDb.OleDbType.LongVarBinary, data.Length, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), Nothing, System.Data.DataRowVersion.Current, data)
                Case eDataBaseType.ORACLE
                    objConn = New System.Data.OleDb.OleDbConnection(connstr)
                    objCmd = New System.Data.OleDb.OleDbCommand(sql, objConn)
                    objPr = New System.Data.OleDb.OleDbParameter(variable, System.Data.OleDb.OleDbType.LongVarBinary, data.Length, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), Nothing, System.Data.DataRowVersion.Current, data)
                Case eDataBaseType.MYSQL
                    objConn = New MySql.Data.MySqlClient.MySqlConnection(connstr)
                    objCmd = New MySql.Data.MySqlClient.MySqlCommand(sql, objConn)
                    objPr = New MySql.Data.MySqlClient.MySqlParameter(variable, MySql.Data.MySqlClient.MySqlDbType.LongBlob, data.Length, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), Nothing, System.Data.DataRowVersion.Current, data)
                Case Else
                    objConn = New System.Data.SqlClient.SqlConnection(connstr)
                    objCmd = New System.Data.SqlClient.SqlCommand(sql, objConn)
                    objPr = New System.Data.SqlClient.SqlParameter(variable, System.Data.SqlDbType.Image, data.Length, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, data)
            End Select

            ' The parameter name must match the placeholder used in sql. It is added before
            ' Open, so the command is complete before the connection opens.
            objCmd.Parameters.add(objPr)
            objConn.Open()
            ' Sent as a prepared statement on MySQL, for the reason given in ExecuteDataset.
            If udtLoginInfo.DatabaseType = eDataBaseType.MYSQL Then objCmd.Prepare()
            objCmd.CommandTimeout = intCommandTimeOut
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            objConn.Close()
            objConn.Dispose()
            Return True
        Catch ex As Exception
            ex.HelpLink = sql
            oLastDataError = New DataError(ex)
            If Not IsNothing(objCmd) Then objCmd.Dispose()
            If Not IsNothing(objConn) Then objConn.Dispose()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the connection string for the set DataBase TYPE
    ''' </summary>
    ''' <returns>Connection String for the set DataBase TYPE</returns>
    ''' <remarks>
    ''' Creation date: 4-5-2005<br />
    ''' History: 24-8-2007<br />
    ''' -Added serverport parameter option for MySQL using LoginInfo.ServerPort()
    ''' </remarks>
    Public Function GetConnectionString() As String
        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.SQL2K
                ' The Boolean is concatenated as text, giving "Trusted_Connection=True" or
                ' "Trusted_Connection=False". When it is True, SqlClient uses Windows
                ' authentication and ignores User ID and Password.
                Return "server=" & udtLoginInfo.Server & "; User ID=" & udtLoginInfo.UserName & "; Password=" & udtLoginInfo.Password & "; database=" & udtLoginInfo.Database & "; Trusted_Connection=" & udtLoginInfo.UseTrustedConnection
            Case eDataBaseType.SQL2005, eDataBaseType.SQL2008
                Return "Data Source=" & udtLoginInfo.Server & ";Initial Catalog=" & udtLoginInfo.Database & ";User ID=" & udtLoginInfo.UserName & ";Password=" & udtLoginInfo.Password & "; Trusted_Connection = " & udtLoginInfo.UseTrustedConnection
            Case eDataBaseType.MSACCESS
                ' For Access, Database holds the path of the database file and Server is not
                ' used.
                Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & udtLoginInfo.Database & ";User Id=" & udtLoginInfo.UserName & ";Password=" & udtLoginInfo.Password & ";"
            Case eDataBaseType.ORACLE
                If udtLoginInfo.UseTrustedConnection Then
                    Return "Provider=msdaora;Data Source=" & udtLoginInfo.Server & ";Persist Security Info=False;Integrated Security=Yes;"
                Else
                    Return "Provider=msdaora;Data Source=" & udtLoginInfo.Server & ";User Id=" & udtLoginInfo.UserName & ";Password=" & udtLoginInfo.Password & ";"
                End If
            Case eDataBaseType.MYSQL
                ' Port 0 means no Port key is written, so the connector uses its default port.
                If udtLoginInfo.ServerPort = 0 Then
                    Return "Server=" & udtLoginInfo.Server & ";Database=" & udtLoginInfo.Database & ";Uid=" & udtLoginInfo.UserName & ";Pwd=" & udtLoginInfo.Password & ";"
                Else
                    Return "Server=" & udtLoginInfo.Server & ";Port=" & udtLoginInfo.ServerPort & ";Database=" & udtLoginInfo.Database & ";Uid=" & udtLoginInfo.UserName & ";Pwd=" & udtLoginInfo.Password & ";"
                End If
            Case eDataBaseType.ACCESS2K7
                ' The ACE string carries no user name or password, whatever LoginInfo holds.
                Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & udtLoginInfo.Database & ";Persist Security Info=False;"
            Case Else
                ' Any other type gives an empty connection string, and opening a connection
                ' with it fails.
                Return ""
        End Select
    End Function

    ' Placeholder values: supply the real key and IV
    Public ReadOnly key() As Byte = New Byte(23) {}
    Public ReadOnly iv() As Byte = New Byte(7) {}


    ''' <summary>
    ''' Default Constructor. Loginfo is set to empty, default DataBaseType is SQL2K
    ''' </summary>
    ''' <remarks>
    ''' Creation date: 30-5-2005<br />
    ''' Updated      : 11-03-2006<br />
    ''' -CommandTimeout default to 30
    ''' </remarks>
    Public Sub New()
        ' SQL2K is stored in the DataBaseType property only. LoginInfo.DatabaseType keeps its
        ' own value, which is 0 until LoginInfo is assigned.
        intDataBaseType = eDataBaseType.SQL2K
        intCommandTimeOut = 30
        ' LastDataError starts as a non-Nothing object, so callers can read it before any
        ' failure has happened.
        oLastDataError = New DataError("")
    End Sub

    Public Function GetUserTables() As String()

        Try
            Dim oDataset As New DataSet
            Dim iCounter As Long
            ' Declaring the array with -1 makes it empty, so a database with no tables returns
            ' a zero-length array, not Nothing.
            Dim CurrentArray(-1) As String
            Dim QueryString As String

            ' xtype 'U' limits the query to user tables in the SQL Server catalogue.
            ' dtproperties also has xtype 'U', so it is excluded by name.
            QueryString = "SELECT * FROM sysobjects WHERE xtype = 'U' and name <> 'dtproperties'"

            ' ExecuteDataset throws on failure and that exception is rethrown here, so this
            ' method never returns an error value.
            oDataset = Me.ExecuteDataset(Me.GetConnectionString, QueryString)

            For iCounter = 0 To oDataset.Tables(0).Rows.Count - 1
                ' ReDim Preserve grows the array by one element per row, keeping the names
                ' already stored.
                ReDim Preserve CurrentArray(iCounter)

                CurrentArray(iCounter) = CStr(oDataset.Tables(0).Rows(iCounter).Item("name"))

            Next
            Return CurrentArray

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Transform a standard SQL statement to the SQL statement for the MySQL server syntax
    ''' </summary>
    ''' <param name="sql">SQL statement to transcode</param>
    ''' <returns>The SQL string in MySQL syntax, if in MySQL datbase mode</returns>
    Private Function ConvertSQLSyntax(ByVal sql As String) As String
        Select Case udtLoginInfo.DatabaseType
            Case eDataBaseType.MYSQL
                ''  Transform TOP statement to LIMIT
                ''  Example: SELECT TOP 4 NAME, PHONE FROM CUSTOMER 
                ''  Is to:   SELECT NAME, PHONE FROM CUSTOMER LIMIT 4
                If sql.Contains("SELECT TOP") Then
                    Dim sTemp As String = ""
                    Dim iLimit As Integer = 1
                    ' Worked example: "SELECT TOP 4 NAME, PHONE FROM CUSTOMER" leaves sTemp =
                    ' "4 NAME, PHONE FROM CUSTOMER". Any text before TOP is thrown away and
                    ' rebuilt as "SELECT ", so the statement must start with SELECT TOP.
                    sTemp = sql.Substring(sql.IndexOf("TOP ") + 4) ''  Still has the TOP limit at the start, strip this
                    ' The number must be followed by a space, and CInt throws on anything that
                    ' is not a number, such as "(4)". Here that gives iLimit = 4.
                    iLimit = CInt(sTemp.Substring(0, sTemp.IndexOf(" "))) ''  Limit size
                    ' This drops the number and its following space, leaving the column list
                    ' and the rest of the statement.
                    sTemp = sTemp.Substring(sTemp.IndexOf(" ") + 1)
                    ' LIMIT is appended at the very end, so it lands after any WHERE or ORDER
                    ' BY. The result here is "SELECT NAME, PHONE FROM CUSTOMER LIMIT 4".
                    sql = "SELECT " & sTemp & " LIMIT " & iLimit
                End If
        End Select

        Return sql
    End Function

End Class
