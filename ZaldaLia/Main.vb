Imports PeldaLin.PeldaLinHelper
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Holds shared helpers for building database-specific SQL text, for reading configuration from the
''' local-machine registry, and for optional debug timing logs. The date helpers and every
''' BuildSQLStatement overload branch on eDataBaseType so that MYSQL gets different date syntax from
''' the SQL Server variants. All BuildSQLStatement overloads funnel into the string-based one that
''' takes a database type, which parses an operator prefix off the value and returns a WHERE
''' fragment ending in "AND ". DebugPrint asks GetConfig, which goes through GetRegistryValue,
''' whether logging is on. dateSelector is module-wide state that keeps its "GETDATE()" default
''' until SetDatabaseTypeVariables is called with MYSQL.
''' </summary>
Module Main
    ''' <summary>
    ''' While selecting with _dataBase based on this Version GETDATE for MYSQL is different
    ''' </summary>
    ''' <remarks></remarks>
    Public dateSelector As String = "GETDATE()"
    ''' <summary>
    ''' Common data path of MelvaLor
    ''' </summary>
    ''' <remarks></remarks>
    Public CommonDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CyviNia\MelvaLor")

    ''' <summary>
    ''' Only MYSQL switches the token to "now()"; every other value, including ones not listed,
    ''' resets it to "GETDATE()".
    ''' </summary>
    Public Sub SetDatabaseTypeVariables(ByVal DatabaseVersion As eDataBaseType)

        Select Case DatabaseVersion
            Case eDataBaseType.SQL2005, eDataBaseType.SQL2008
                dateSelector = "GETDATE()"
            Case eDataBaseType.SQL2K
                dateSelector = "GETDATE()"
            Case eDataBaseType.MYSQL
                dateSelector = "now()"
            Case Else
                dateSelector = "GETDATE()"
        End Select

    End Sub

    ''' <summary>
    ''' While adding datetime value to database based on this Version format is different
    ''' </summary>
    ''' <param name="DatabaseVersion"></param>
    ''' <param name="dtDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertToDateTime(ByVal DatabaseVersion As eDataBaseType, ByVal dtDate As String) As String
        ' For the SQL Server types and any unlisted type, the text is parsed and converted back
        ' with VB's CType, so the result follows the machine's current culture rather than a fixed
        ' pattern.
        Select Case DatabaseVersion
            Case eDataBaseType.SQL2005, eDataBaseType.SQL2008
                Return CType(Convert.ToDateTime(dtDate), String)
            Case eDataBaseType.SQL2K
                Return CType(Convert.ToDateTime(dtDate), String)
            Case eDataBaseType.MYSQL
                ' NoCurrentDateDefault gives a time-only string the date 0001-01-01 instead of
                ' today. Nothing becomes the default DateTime, "0001-01-01 00:00:00". An empty
                ' string is not Nothing and reaches DateTime.Parse, which throws FormatException.
                ' Example under en-US: "3/5/2021 2:30 PM" becomes "2021-03-05 14:30:00".
                Dim dtVal As DateTime = If(dtDate Is Nothing, Nothing, DateTime.Parse(dtDate, Nothing, Globalization.DateTimeStyles.NoCurrentDateDefault))
                Return dtVal.ToString("yyyy-MM-dd HH:mm:ss")
            Case Else
                Return CType(Convert.ToDateTime(dtDate), String)
        End Select
    End Function

#Region "Build SQL Statement"
    ''' <summary>
    ''' This function is used to build portions of the 'where' part of an SQL statement.  It makes
    ''' it easier to handle the parameter type that is passed in the WhereClause(). 
    ''' If not null or 0 for numbers and dates, 
    ''' this function will return the WHERE portion of the SQL statement
    ''' to append to the "SELECT * FROM [tablename]" + the variable returned here.  This
    ''' method will append an "AND " at the end of the string!
    ''' </summary>
    ''' <param name="FieldName">The name of the field/column to be checked.</param>
    ''' <param name="oProperty">The value as a string.  Number: 10, String: Bill</param>
    ''' <param name="DataType">Use DataType[oNumber, oString, oBoolean, oDateTime]</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As String, ByVal DataType As DataType) As String
        ' Overloads without a database type pass SQL2005, so their date conditions use the "
        ' 12:00:00 AM" / " 11:59:59 PM" form rather than the MYSQL one.
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, oProperty, DataType, False)
    End Function

    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As String, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, oProperty, DataType, ExactMatch)
    End Function

    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As Integer, ByVal DataType As DataType) As String
        ' Numeric overloads prefix "=" so the value goes through the same operator parsing as
        ' text. Example: 10 becomes "=10", the "=" is stripped, and with oNumber the result is
        ' "Field = 10 AND ". A value of 0 produces an empty fragment.
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, "=" & oProperty.ToString, DataType, False)
    End Function

    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As Integer, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, "=" & oProperty.ToString, DataType, ExactMatch)
    End Function

    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As Double, ByVal DataType As DataType) As String
        ' InvariantCulture keeps "." as the decimal separator, so 2.5 always becomes "=2.5"
        ' whatever the machine culture.
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, "=" & oProperty.ToString(CultureInfo.InvariantCulture), DataType, False)
    End Function

    Public Function BuildSQLStatement(ByVal FieldName As String, ByVal oProperty As Double, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Return BuildSQLStatement(eDataBaseType.SQL2005, FieldName, "=" & oProperty.ToString(CultureInfo.InvariantCulture), DataType, ExactMatch)
    End Function

#Region "Build statements as per database type"
    ''' <summary>
    ''' Same wrappers as above, but the caller picks the database type, which only changes the
    ''' oDateTime branch.
    ''' </summary>
    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As Integer, ByVal DataType As DataType) As String
        Return BuildSQLStatement(DatabaseVersion, FieldName, "=" & oProperty.ToString, DataType, False)
    End Function

    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As Integer, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Return BuildSQLStatement(DatabaseVersion, FieldName, "=" & oProperty.ToString, DataType, ExactMatch)
    End Function

    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As Double, ByVal DataType As DataType) As String
        Return BuildSQLStatement(DatabaseVersion, FieldName, "=" & oProperty.ToString(CultureInfo.InvariantCulture), DataType, False)
    End Function

    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As Double, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Return BuildSQLStatement(DatabaseVersion, FieldName, "=" & oProperty.ToString(CultureInfo.InvariantCulture), DataType, ExactMatch)
    End Function
    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As String, ByVal DataType As DataType) As String
        Return BuildSQLStatement(DatabaseVersion, FieldName, oProperty, DataType, False)
    End Function

    ''' <summary>
    ''' Core builder. It doubles quotes, strips at most one two-character and one one-character
    ''' operator prefix from the value, and then formats a fragment for the data type. The result is
    ''' "" when a filter rule drops the value.
    ''' </summary>
    Public Function BuildSQLStatement(ByVal DatabaseVersion As eDataBaseType, ByVal FieldName As String, ByVal oProperty As String, ByVal DataType As DataType, ByVal ExactMatch As Boolean) As String
        Try
            Dim WhereSQL As String, likeOperator As String, equalsOperator As String, searchText As String

            ' VB string comparison treats Nothing as equal to "", so both Nothing and empty input
            ' return Nothing rather than "".
            If oProperty = "" Then Return Nothing

            ' Quotes are doubled before the prefix is parsed, so a value starting with "'" begins
            ' with "''" and is not read as an operator.
            oProperty = rq(oProperty)
            WhereSQL = ""
            likeOperator = "LIKE"
            equalsOperator = "="
            '=====================
            ' See if the first char is a < > =
            '=====================
            If oProperty.Length >= 2 Then
                searchText = oProperty.Substring(0, 2)

                If searchText = ">=" Then
                    equalsOperator = ">="
                    oProperty = oProperty.Substring(2)
                ElseIf searchText = "<=" Then
                    equalsOperator = "<="
                    oProperty = oProperty.Substring(2)
                End If
            End If

            ' See if its a not equals
            searchText = oProperty.Substring(0, 1)
            If searchText = "!" Then
                equalsOperator = "<>"
                likeOperator = "NOT LIKE"
                oProperty = oProperty.Substring(1)
            ElseIf searchText = "<" Then
                equalsOperator = "<" : oProperty = oProperty.Substring(1)
            ElseIf searchText = ">" Then
                equalsOperator = ">" : oProperty = oProperty.Substring(1)
            ElseIf searchText = "=" Then
                equalsOperator = "=" : oProperty = oProperty.Substring(1)
            ElseIf searchText = "-" Then
                equalsOperator = "<>"
                likeOperator = "NOT LIKE"
                oProperty = oProperty.Substring(1)
            End If
            '=====================
            ' Build the condition for the data type
            '=====================
            Select Case DataType
                Case DataType.oDateTime
                    oProperty = oProperty.Replace(ChrW(&H202F), " ") ' ICU's en-US puts a narrow no-break space before AM/PM
                    Select Case DatabaseVersion
                        Case eDataBaseType.MYSQL
                            ' A value that is only a midnight time counts as no date and leaves
                            ' the fragment empty.
                            If oProperty <> "" And oProperty <> "12:00:00 AM" And oProperty <> "00:00:00 AM" Then
                                If equalsOperator <> "=" Then
                                    ' Non-equality operators compare against the start of the day.
                                    ' CType parses the text in the current culture. Example:
                                    ' ">=3/5/2021" gives "Field >= '2021-03-05 00:00:00' AND ".
                                    WhereSQL = FieldName & " " & equalsOperator & " '" & CType(oProperty, DateTime).ToString("yyyy-MM-dd") & " 00:00:00' AND "
                                Else
                                    ' Equality becomes a whole-day range. Example: "3/5/2021"
                                    ' gives "Field BETWEEN '2021-03-05 00:00:00' AND '2021-03-05
                                    ' 23:59:59' AND ".
                                    WhereSQL = FieldName & " BETWEEN '" & CType(oProperty, DateTime).ToString("yyyy-MM-dd") & " 00:00:00' AND '" & CType(oProperty, DateTime).ToString("yyyy-MM-dd") & " 23:59:59' AND "
                                End If
                            End If
                        Case Else
                            If oProperty <> "" And oProperty <> "12:00:00 AM" And oProperty <> "00:00:00 AM" Then
                                If equalsOperator <> "=" Then
                                    ' For other databases the date text is inserted as typed, with
                                    ' a time appended, and the server parses it. Example:
                                    ' "<3/5/2021" gives "Field < '3/5/2021 12:00:00 AM' AND ".
                                    WhereSQL = FieldName & " " & equalsOperator & " '" & oProperty & " 12:00:00 AM' AND "
                                Else
                                    ' Equality spans midnight to 11:59:59 PM of the given day.
                                    WhereSQL = FieldName & " BETWEEN '" & oProperty & " 12:00:00 AM' AND '" & oProperty & " 11:59:59 PM' AND "
                                End If
                            End If
                    End Select
                Case DataType.oNumber
                    ' A value of zero adds no condition, even when it is negated ("!0"). Text that
                    ' is not numeric makes CType throw InvalidCastException. The value is inserted
                    ' unquoted.
                    If CType(oProperty, Double) <> 0 Then WhereSQL = FieldName & " " & equalsOperator & " " & oProperty & " AND "
                Case DataType.oString
                    If oProperty <> "" Then
                        ' A value of two double-quote characters stands for an empty string: an
                        ' exact match compares with '' and a LIKE match becomes '%'.
                        If oProperty = """""" Then oProperty = ""
                        If ExactMatch Then
                            WhereSQL = FieldName & " " & equalsOperator & " '" & oProperty & "' AND "
                        Else
                            ' A non-exact match is a prefix match and ignores any "<" or ">"
                            ' operator. Example: "Bill" gives "Name LIKE 'Bill%' AND ", and
                            ' "!Bill" gives "Name NOT LIKE 'Bill%' AND ".
                            WhereSQL = FieldName & " " & likeOperator & " '" & oProperty & "%' AND "
                        End If
                    End If
                Case DataType.oBoolean
                    ' The boolean case always adds a condition. Convert.ToBoolean accepts "True"
                    ' or "False", so "True" gives "Flag LIKE 1 AND ". Any other text throws
                    ' FormatException.
                    WhereSQL = FieldName & " " & likeOperator & " " & Convert.ToInt32(Convert.ToBoolean(oProperty)) & " AND "
            End Select

            ' Unlisted data types and filtered-out values return "", while empty input returned
            ' Nothing earlier.
            Return WhereSQL

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Replace strings ' characters with '' so that it won't break when it gets saved to a database.
    ''' </summary>
    ''' <param name="strString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function rq(ByVal strString As String) As String
        ' Example: O'Brien becomes O''Brien, which SQL reads back as one quote inside a quoted
        ' literal.
        Return Replace(strString, "'", "''")
    End Function

#End Region

#Region "Enums"
    ''' <summary>
    ''' Used for the BuildSQLStatement() method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DataType
        oNumber = 0
        oString = 1
        oDateTime = 2
        oBoolean = 3
    End Enum

#End Region

    Public Function CBoolToInt(ByVal value As Boolean) As Integer
        ' CInt(True) is -1 in VB, so Abs maps True to 1 and False to 0.
        Return Math.Abs(CInt(value))
    End Function

#Region "Debug"
    Public Function DebugPrint(ByVal FileName As String, ByVal StringToWrite As String, ByVal debugDate As Long, ByVal NewDate As Long) As Long
        ' Appends to the existing log without erasing it.
        Return DebugPrint(FileName, StringToWrite, debugDate, NewDate, False)
    End Function

    ''' <summary>
    ''' Used to display debug end-time in a file called debug.log
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <param name="StringToWrite"></param>
    ''' <param name="debugDate"></param>
    ''' <param name="NewDate"></param>
    ''' <param name="ErasePrevious"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DebugPrint(ByVal FileName As String, ByVal StringToWrite As String, ByVal debugDate As Long, ByVal NewDate As Long, ByVal ErasePrevious As Boolean) As Long

        ' Writes only when the registry value DebugMode is exactly "5", otherwise it returns 0. On
        ' a write it returns Now.Ticks, a tick count that can be passed back as debugDate to time
        ' the next step. Each line starts with NewDate - debugDate.
        Try

            Dim sw As StreamWriter
            ' A bare name, joined with CommonDataPath before use.
            Dim filePath As String = "debug.log"

            If GetConfig("DebugMode", "0") = "5" Then
                filePath = Path.Combine(CommonDataPath, filePath)
                ' Create a file to write to.
                If ErasePrevious = True Then
                    ' A failed delete is ignored, so the new line is appended to the old file
                    ' instead.
                    Try

                        If File.Exists(filePath) Then
                            File.Delete(filePath)
                        End If
                    Catch ex As Exception
                        'Do nothing
                    End Try
                End If


                ' AppendText creates the file if it is missing but not the folder. A missing
                ' folder throws, and the outer Catch returns 0.
                sw = File.AppendText(filePath)
                ' Write a String to the file.
                If StringToWrite.Contains(vbCrLf) Then
                    ' Embedded CRLFs are removed from the message and one CRLF is added after
                    ' WriteLine, leaving a blank line after the entry. The elapsed value is padded
                    ' to 15 characters, e.g. "1500" plus 11 spaces.
                    sw.WriteLine((NewDate - debugDate).ToString.PadRight(15) & vbTab & vbTab & "[" & StringToWrite.Replace(vbCrLf, "") & "]" & vbCrLf)
                Else
                    sw.WriteLine((NewDate - debugDate).ToString.PadRight(15) & vbTab & vbTab & "[" & StringToWrite & "]")
                End If
                ' Close the stream.
                sw.Close()

                Return Now.Ticks
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try

    End Function
#End Region

#Region "Configuration"
    Public Function GetConfig(ByVal MyKey As String) As String
        ' With no default, a missing or empty value comes back as "".
        Return GetConfig(MyKey, "")
    End Function

    Public Function GetConfig(ByVal MyKey As String, ByVal DefaultValue As String) As String
        Try

            ' A Nothing result also compares equal to "" in VB, so a missing value returns
            ' DefaultValue. Non-string registry data is converted to its text.
            Dim result As String = GetRegistryValue(Registry.LocalMachine, "SOFTWARE\\CyviNia\\MelvaLor\\Configuration", MyKey)

            If result = "" Then
                Return DefaultValue
            Else
                Return result
            End If

        Catch ex As Exception
            Return DefaultValue
        End Try

    End Function

    Public Function GetRegistryValue(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyName As String) As Object
        Try
            ' Opened read-only. A missing key leaves regkey as Nothing, the GetValue call then
            ' fails, and the Catch returns "". A missing value returns Nothing.
            Dim regkey As RegistryKey = RootKey.OpenSubKey(SubKey, False)
            Dim regvalue As Object = regkey.GetValue(KeyName)
            regkey.Close()
            Return regvalue
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region


End Module
