' Stores and searches entries in a DNCList table, each made of a match type, a text to match
' against, and Warn and Prevent flags. An instance is both one record and a search filter. Add
' inserts a row under a new GUID, and Update and Delete act on the row whose UID the instance
' holds. Find and GetDNCItem build new instances from table rows, and those instances share the
' caller's PeldaLinHelper. When the helper reports a failed statement by returning False, the
' method throws the exception taken from its LastDataError.
Imports PeldaLin

Public Class DNCList
    Private data As PeldaLinHelper

    Private strUID As String
    Private intMatchType As Integer
    Private strMatchText As String
    ''' <summary>
    ''' New entries default to warning without preventing.
    ''' </summary>
    Private bPrevent As Boolean = False
    Private bWarn As Boolean = True

    ''' <summary>
    ''' These values are stored as integers in the MatchType column. Find treats 0, which matches no
    ''' member, as "any type".
    ''' </summary>
    Public Enum Types
        Customer = 1
        Company = 2
        Bank = 3
    End Enum

    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum

    ''' <summary>
    ''' UID can only be set by Add or by loading a row, so Update and Delete need an instance that
    ''' came from Add, Find or GetDNCItem.
    ''' </summary>
    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property
    Public Property MatchType() As Types
        Get
            Return intMatchType
        End Get
        Set(ByVal Value As Types)
            intMatchType = Value
        End Set
    End Property
    Public Property MatchText() As String
        Get
            Return strMatchText
        End Get
        Set(ByVal Value As String)
            strMatchText = Value
        End Set
    End Property
    Public Property Warn() As Boolean
        Get
            Return bWarn
        End Get
        Set(ByVal Value As Boolean)
            bWarn = Value
        End Set
    End Property
    Public Property Prevent() As Boolean
        Get
            Return bPrevent
        End Get
        Set(ByVal Value As Boolean)
            bPrevent = Value
        End Set
    End Property
    Public Sub Add()
        Try
            Dim strNewUID As String = System.Guid.NewGuid.ToString
            Dim strSQL As String = "INSERT INTO DNCList (UID, MatchType, MatchText, Warn, Prevent)"
            ' In VB, CInt(True) is -1, so Math.Abs turns the flags into 1 for True and 0 for
            ' False.
            strSQL &= " VALUES('" & strNewUID & "'," & intMatchType & ",'" & rq(strMatchText) & "'," & Math.Abs(CInt(bWarn)) & "," & Math.Abs(CInt(bPrevent)) & ")"
            Dim ret As Boolean = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ret Then Throw data.LastDataError.GetException()
            ' The new GUID is kept only after the insert succeeds, so a failed insert leaves the
            ' instance's UID as it was.
            strUID = strNewUID
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub Update()
        Try
            Dim strSQL As String = "UPDATE DNCList SET MatchType = " & intMatchType & ", MatchText = '" & rq(strMatchText) & "', Warn = " & Math.Abs(CInt(bWarn)) & ", Prevent = " & Math.Abs(CInt(bPrevent)) & " WHERE UID = '" & strUID & "'"
            Dim ret As Boolean = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ret Then Throw data.LastDataError.GetException()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub Delete()
        Try
            Dim strSQL As String = "DELETE FROM DNCList WHERE UID = '" & strUID & "'"
            Dim ret As Boolean = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not ret Then Throw data.LastDataError.GetException
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The shorter overloads mean no ordering, or the given ordering ascending.
    ''' </summary>
    Public Function Find() As DNCList()
        Return Find("", Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String) As DNCList()
        Return Find(OrderBy, Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As DNCList()
        Try
            Dim items(-1) As DNCList
            Dim strSQL As String = ""
            ' A MatchType never set stays 0, which no enum member uses, so that case selects rows
            ' of every type.
            If intMatchType <> 0 Then
                strSQL = "SELECT * FROM DNCList WHERE MatchType = " & intMatchType
            Else
                strSQL = "SELECT * FROM DNCList"
            End If
            If OrderBy <> "" Then
                ' OrderBy is placed into the SQL text, so it must pass IsColumnList first. A
                ' failing list throws ArgumentException before any query runs.
                If Not IsColumnList(OrderBy) Then Throw New ArgumentException("OrderBy must be a list of column names", "OrderBy")
                ' A Direction value other than the two members adds no ORDER BY clause at all.
                Select Case Direction
                    Case Direction.Ascending
                        strSQL &= " ORDER BY " & OrderBy & " ASC"
                    Case Direction.Descending
                        strSQL &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            Dim dsT As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)
            Dim intIndex As Integer = 0
            ' A row matches when the searched MatchText starts with the stored MatchText, so
            ' stored entries act as prefixes. For example, stored "555" matches a search for
            ' "5551234", but stored "5551234" does not match a search for "555".
            If MatchText <> "" Then
                For Y As Integer = 0 To dsT.Tables(0).Rows.Count() - 1
                    If MatchText.StartsWith(dsT.Tables(0).Rows(Y).Item("MatchText")) Then
                        ' The array grows by one slot per match, and intIndex counts matches
                        ' separately from the row index Y. Because items starts as an empty array,
                        ' no matches gives a zero-length array rather than Nothing.
                        ReDim Preserve items(intIndex)
                        items(intIndex) = New DNCList(data)
                        items(intIndex).strUID = dsT.Tables(0).Rows(Y).Item("UID").ToString
                        items(intIndex).MatchType = CInt(dsT.Tables(0).Rows(Y).Item("MatchType"))
                        items(intIndex).MatchText = dsT.Tables(0).Rows(Y).Item("MatchText").ToString
                        items(intIndex).Warn = CBool(dsT.Tables(0).Rows(Y).Item("Warn"))
                        items(intIndex).Prevent = CBool(dsT.Tables(0).Rows(Y).Item("Prevent"))
                        intIndex += 1
                    End If
                Next
            Else
                ' Without MatchText, every returned row is copied, and the array index equals the
                ' row index.
                For Y As Integer = 0 To dsT.Tables(0).Rows.Count - 1
                    ReDim Preserve items(Y)
                    items(Y) = New DNCList(data)
                    items(Y).strUID = dsT.Tables(0).Rows(Y).Item("UID").ToString
                    items(Y).MatchType = CInt(dsT.Tables(0).Rows(Y).Item("MatchType"))
                    items(Y).MatchText = dsT.Tables(0).Rows(Y).Item("MatchText").ToString
                    items(Y).Warn = CBool(dsT.Tables(0).Rows(Y).Item("Warn"))
                    items(Y).Prevent = CBool(dsT.Tables(0).Rows(Y).Item("Prevent"))
                Next
            End If
            Return items
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when no row has this UID. If several rows share it, only the first is used.
    ''' </summary>
    Public Function GetDNCItem(ByVal strUID As String) As DNCList
        Try
            Dim dsT As DataSet
            Dim objDNC As New DNCList(data)
            Dim strSQL As String = "SELECT * FROM DNCList WHERE UID = '" & rq(strUID) & "'"
            dsT = data.ExecuteDataset(data.GetConnectionString, strSQL)
            If dsT.Tables(0).Rows.Count() = 0 Then
                Return Nothing
            Else
                objDNC.strUID = dsT.Tables(0).Rows(0).Item("UID").ToString
                objDNC.MatchType = CInt(dsT.Tables(0).Rows(0).Item("MatchType"))
                objDNC.MatchText = dsT.Tables(0).Rows(0).Item("MatchText").ToString
                objDNC.Warn = CBool(dsT.Tables(0).Rows(0).Item("Warn"))
                objDNC.Prevent = CBool(dsT.Tables(0).Rows(0).Item("Prevent"))
                Return objDNC
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Each comma-separated part, after trimming, must be a bracketed name of letters, digits,
    ''' underscores and spaces, or an identifier that starts with a letter or underscore and may
    ''' contain dots. So "MatchText, [Match Type]" passes, but "MatchText DESC" fails on the space,
    ''' so sort direction must come from the Direction argument.
    ''' </summary>
    Private Shared Function IsColumnList(ByVal value As String) As Boolean
        For Each part As String In value.Split(","c)
            If Not System.Text.RegularExpressions.Regex.IsMatch(part.Trim(), "^(\[[A-Za-z0-9_ ]+\]|[A-Za-z_][A-Za-z0-9_.]*)$") Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Every database call goes through this helper, and Find and GetDNCItem pass it on to the
    ''' instances they create.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLinHelper)
        data = DataObject
    End Sub


End Class
