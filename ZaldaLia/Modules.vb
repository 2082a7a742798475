#Region "Imports"
Imports System.IO
Imports PeldaLin.PeldaLinHelper
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


#End Region
#Region "CustomerDocuments Class"
''' <summary>
''' Holds one row of the CustomerDocuments table and also carries the data-access methods
''' (GetDocument, GetDocuments, Delete, DeleteAll) that run through the same helper. The text
''' columns are written by AddNew or Update. The image bytes are written afterwards, in a separate
''' AddPicture step.
''' </summary>
Public Class CustomerDocuments

    ''' <summary>
    ''' The helper given to the constructor; every query in this class goes through it, and
    ''' documents built by GetDocument and GetDocuments are handed the same instance.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper

    ''' <summary>
    ''' Unset until AddNew succeeds or a loader fills it; Update and AddPicture key their WHERE
    ''' clauses on it, so an object must be added or loaded before either is used.
    ''' </summary>
    Private strUID As String
    Private binImage As Image
    ''' <summary>
    ''' The image as stored bytes: what AddPicture writes and what the Image getter decodes, so it,
    ''' not an Image object, decides what is saved.
    ''' </summary>
    Private binImageArray() As Byte

    'Hmm... Properties?  Let's encapsulate all data access to the actual database within the class

    Public Property CustomerUID As String = ""
    ''' <summary>
    ''' Defaults to construction time; the loaders refill it from the column's text through an
    ''' implicit String-to-Date conversion, which parses with the current culture.
    ''' </summary>
    Public Property DateAdded As Date = Now
    Public Property DocumentName As String = ""
    Public Property DocumentDescription As String = ""
    Public Property DocumentType As String = ""
    Public Property DocumentExtension As String = ""
    Public Property ImagePath As String = ""

    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property

    ''' <summary>
    ''' The getter decodes a new Image from the stored bytes on every call; the setter re-encodes
    ''' whatever it is given.
    ''' </summary>
    Public Property Image As Image
        Get
            Try
                ' GetPicture swallows decoding errors, so the getter yields Nothing both when no
                ' bytes are held and when they cannot be decoded.
                Return GetPicture(binImageArray)
            Catch ex As Exception
                Throw ex
            End Try
        End Get
        Set(value As Image)
            Try
                If Not IsNothing(value) Then
                    Dim imageStream As New System.IO.MemoryStream
                    ' Saving as JPEG means the stored bytes are always JPEG, whatever the source
                    ' format, and each set is a lossy re-encode.
                    value.Save(imageStream, System.Drawing.Imaging.ImageFormat.Jpeg)
                    binImageArray = imageStream.ToArray
                    binImage = value
                    imageStream.Flush()
                    imageStream.Close()
                Else
                    ' Clearing the bytes means "no image"; the next AddNew or Update then makes
                    ' AddPicture delete the document row.
                    binImageArray = Nothing
                    binImage = Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Set
    End Property

#Region "Picture Functions"

    ''' <summary>
    ''' Builds an Image over a memory stream holding the bytes; any failure, including a Nothing
    ''' array throwing on .Length, returns Nothing instead of raising.
    ''' </summary>
    Private Function GetPicture(ByVal PictureData() As Byte) As Image
        Try
            Dim memStream As New MemoryStream
            ' The stream is left open because GDI+ reads from it for the lifetime of the returned
            ' Image.
            memStream.Write(PictureData, 0, PictureData.Length)
            GetPicture = System.Drawing.Image.FromStream(memStream)
        Catch
            GetPicture = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Second half of every save: runs after the row exists and targets it by UID, so strUID must
    ''' already be set.
    ''' </summary>
    Private Sub AddPicture()

        Try

            If Not IsNothing(binImageArray) Then
                ' A zero-length array takes neither branch, leaving the row and its image column
                ' untouched.
                If binImageArray.Length > 0 Then
                    ' The bytes go in as the @PICTURE parameter rather than being spliced into the
                    ' SQL text.
                    Dim bSuccess As Boolean = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE CustomerDocuments SET [Image] = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binImageArray)

                    If Not bSuccess Then Throw data.LastDataError.GetException
                End If
            Else


                ' With no image held, the whole row is removed, not just its image, so a document
                ' saved through AddNew or Update without an image is no longer in the table
                ' afterwards.
                Dim bSuccess As Boolean = data.ExecuteNonQuery(data.GetConnectionString, "DELETE FROM CustomerDocuments WHERE UID = '" & UID & "'")

                If Not bSuccess Then Throw data.LastDataError.GetException

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Inserts the text columns under a fresh GUID, then stores the image through AddPicture.
    ''' </summary>
    Public Sub AddNew()

        Try

            Dim bSuccess As Boolean
            Dim strNewUID As String
            Dim strSQL As String

            strNewUID = System.Guid.NewGuid.ToString

            strSQL = ""

            strSQL &= "INSERT INTO CustomerDocuments ("
            strSQL &= "UID"
            strSQL &= ",CustomerUID"
            strSQL &= ",DateAdded"
            strSQL &= ",DocumentName"
            strSQL &= ",DocumentDescription"
            strSQL &= ",DocumentType"
            strSQL &= ",DocumentExtension"
            strSQL &= ",ImagePath"
            strSQL &= ")"
            strSQL &= " VALUES('" & strNewUID & "'"
            strSQL &= ",'" & Replace(Me.CustomerUID, "'", "''") & "'"
            strSQL &= ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.DateAdded) & "'"
            strSQL &= ",'" & Main.rq(Me.DocumentName) & "'"
            strSQL &= ",'" & Main.rq(Me.DocumentDescription) & "'"
            strSQL &= ",'" & Main.rq(Me.DocumentType) & "'"
            strSQL &= ",'" & Main.rq(Me.DocumentExtension) & "'"
            strSQL &= ",'" & Main.rq(Me.ImagePath) & "'"
            strSQL &= ")"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

            ' UID is assigned only after the insert succeeds, so a failed insert leaves the
            ' object's previous UID; it must come before AddPicture, whose WHERE clause reads UID.
            strUID = strNewUID

            AddPicture()

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Rewrites every text column of the row whose UID matches strUID, then applies the same image
    ''' rule as AddNew, including the row delete when no image is held.
    ''' </summary>
    Public Sub Update()
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            strSQL = "UPDATE CustomerDocuments SET CustomerUID = '" & Replace(Me.CustomerUID, "'", "''") & "'"
            strSQL &= ",DateAdded = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.DateAdded) & "'"
            strSQL &= ",DocumentName = '" & Main.rq(Me.DocumentName) & "'"
            strSQL &= ",DocumentDescription = '" & Main.rq(Me.DocumentDescription) & "'"
            strSQL &= ",DocumentType = '" & Main.rq(Me.DocumentType) & "'"
            strSQL &= ",DocumentExtension = '" & Main.rq(Me.DocumentExtension) & "'"
            strSQL &= ",ImagePath = '" & Main.rq(Me.ImagePath) & "'"
            strSQL &= " WHERE UID = '" & Me.strUID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

            AddPicture()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row of the document passed in, not of this instance; returns True or throws,
    ''' never False.
    ''' </summary>
    Public Function Delete(ByVal CustomerImage As CustomerDocuments) As Boolean
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            strSQL = "DELETE FROM CustomerDocuments WHERE UID = '" & CustomerImage.UID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

            Return True

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Removes every document row for that customer in one statement; returns True or throws.
    ''' </summary>
    Public Function DeleteAll(ByVal CustomerUID As String) As Boolean
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            strSQL = "DELETE FROM CustomerDocuments WHERE CustomerUID = '" & Replace(CustomerUID, "'", "''") & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

            Return True

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches; otherwise a new object sharing this helper, with its
    ''' image bytes loaded but not decoded.
    ''' </summary>
    Public Function GetDocument(ByVal UID As String) As CustomerDocuments
        Try
            Dim dsData As DataSet
            Dim doc As New CustomerDocuments(data)
            Dim strSQL As String = "SELECT TOP 1 * FROM CustomerDocuments WHERE UID = '" & Replace(UID, "'", "''") & "'"

            dsData = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If dsData.Tables(0).Rows.Count = 0 Then Return Nothing

            doc.strUID = dsData.Tables(0).Rows(0)("UID").ToString
            doc.CustomerUID = dsData.Tables(0).Rows(0)("CustomerUID").ToString
            doc.DateAdded = dsData.Tables(0).Rows(0)("DateAdded").ToString
            doc.DocumentName = dsData.Tables(0).Rows(0)("DocumentName").ToString
            doc.DocumentDescription = dsData.Tables(0).Rows(0)("DocumentDescription").ToString
            doc.DocumentType = dsData.Tables(0).Rows(0)("DocumentType").ToString
            doc.DocumentExtension = dsData.Tables(0).Rows(0)("DocumentExtension").ToString
            doc.ImagePath = dsData.Tables(0).Rows(0)("ImagePath").ToString
            ' The Image column must hold bytes: a DBNull there makes this cast throw, and the
            ' exception reaches the caller.
            doc.binImageArray = CType(dsData.Tables(0).Rows(0)("Image"), Byte())

            Return doc

        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Returns the customer's documents oldest first by DateAdded, and an empty array rather than
    ''' Nothing when there are none.
    ''' </summary>
    Public Function GetDocuments(ByVal CustomerUID As String) As CustomerDocuments()
        Try

            Dim docs() As CustomerDocuments = {}
            Dim i As Integer

            Dim strSQL As String = "SELECT * FROM CustomerDocuments WHERE CustomerUID = '" & Replace(CustomerUID, "'", "''") & "' ORDER BY DateAdded"

            Dim dsData As DataSet

            dsData = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If dsData.Tables(0).Rows.Count = 0 Then Return docs

            ' Sized once to the row count, so each row fills exactly one slot.
            ReDim docs(0 To dsData.Tables(0).Rows.Count - 1)

            For i = 0 To dsData.Tables(0).Rows.Count - 1
                docs(i) = New CustomerDocuments(data)
                docs(i).strUID = dsData.Tables(0).Rows(i)("UID").ToString
                docs(i).CustomerUID = dsData.Tables(0).Rows(i)("CustomerUID").ToString
                docs(i).DateAdded = dsData.Tables(0).Rows(i)("DateAdded").ToString
                docs(i).DocumentName = dsData.Tables(0).Rows(i)("DocumentName").ToString
                docs(i).DocumentDescription = dsData.Tables(0).Rows(i)("DocumentDescription").ToString
                docs(i).DocumentType = dsData.Tables(0).Rows(i)("DocumentType").ToString
                docs(i).DocumentExtension = dsData.Tables(0).Rows(i)("DocumentExtension").ToString
                docs(i).ImagePath = dsData.Tables(0).Rows(i)("ImagePath").ToString
                docs(i).binImageArray = CType(dsData.Tables(0).Rows(i)("Image"), Byte())
            Next

            Return docs

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The helper is required; without it every data method fails on first use.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        data = DataObject
    End Sub
End Class
#End Region
#Region "Customer Notes Class"
''' <summary>
''' The fixed GUID keeps the class's COM identity stable, AutoDual exposes a dual interface to COM
''' clients, and Serializable allows binary serialization, which needs every field, the data helper
''' included, to be serializable.
''' </summary>
<System.Runtime.InteropServices.Guid("DDBA7BC3-AB89-405A-B9D9-5DB90D72A58F")> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
<Serializable()> _
Public Class CustomerNotes

    ''' <summary>
    ''' Public and also exposed through DataConnection; replacing it sends all later queries from
    ''' this object to the new helper.
    ''' </summary>
    Public data As PeldaLin.PeldaLinHelper

    ''' <summary>
    ''' Besides holding a loaded note, these fields act as the filter values Find reads from this
    ''' object.
    ''' </summary>
    Private strUID As String = ""
    Private strCustomerUID As String = ""
    ''' <summary>
    ''' Defaults to construction time; Update writes it and Find filters on it, but AddNew leaves it
    ''' out of the insert.
    ''' </summary>
    Private dtNoteDate As Date = Now
    Private strNote As String = ""
    ''' <summary>
    ''' Set only by the loaders; Delete and UnDelete change the database row but not this flag on
    ''' any object.
    ''' </summary>
    Private bActive As Boolean = True

    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum

    Public Property DataConnection() As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal value As PeldaLin.PeldaLinHelper)
            data = value
        End Set
    End Property

    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property
    Public Property CustomerUID() As String
        Get
            Return strCustomerUID
        End Get
        Set(ByVal value As String)
            strCustomerUID = value
        End Set
    End Property
    Public Property NoteDate() As Date
        Get
            Return dtNoteDate
        End Get
        Set(ByVal value As Date)
            dtNoteDate = value
        End Set
    End Property
    Public Property Note() As String
        Get
            Return strNote
        End Get
        Set(ByVal value As String)
            strNote = value
        End Set
    End Property
    Public ReadOnly Property Active As Boolean
        Get
            Return bActive
        End Get
    End Property

    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' With OverrideUID True the note is inserted under its current strUID, which is empty on a
    ''' fresh object, instead of a new GUID.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try

            Dim bSuccess As Boolean
            Dim strNewUID As String

            If Not OverrideUID Then
                strNewUID = Guid.NewGuid.ToString
            Else
                strNewUID = strUID
            End If

            Dim strSQL As String = ""

            ' Only UID, CustomerUID and Note are inserted; NoteDate and Active take whatever the
            ' table's column defaults supply.
            strSQL &= "INSERT INTO CustomerNotes ("
            strSQL &= "UID, "
            strSQL &= "CustomerUID, "
            strSQL &= "Note"
            strSQL &= ")"
            strSQL &= " VALUES('" & strNewUID & "'"
            strSQL &= ",'" & Replace(Me.strCustomerUID, "'", "''") & "'"
            strSQL &= ",'" & Main.rq(Me.strNote) & "'"
            strSQL &= ")"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

            ' The UID is recorded only after the insert succeeds, so later Update and Delete calls
            ' target the new row.
            strUID = strNewUID

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Writes NoteDate and Note only; CustomerUID and Active are never changed here.
    ''' </summary>
    Public Sub Update()
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            strSQL = "UPDATE CustomerNotes SET NoteDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.dtNoteDate) & "', "
            strSQL &= "Note = '" & Main.rq(Me.strNote) & "' "
            strSQL &= "WHERE UID = '" & Me.strUID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Each shorter overload fills one default: no ordering, ascending, active notes only, at most
    ''' 100 rows.
    ''' </summary>
    Public Function Find() As CustomerNotes()
        Return Find("")
    End Function
    Public Function Find(ByVal OrderBy As String) As CustomerNotes()
        Return Find(OrderBy, Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As CustomerNotes()
        Return Find(OrderBy, Direction, False)
    End Function
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean) As CustomerNotes()
        Return Find(OrderBy, Direction, IncludeInactive, 100)
    End Function
    Public Function Find(ByVal TopN As Integer) As CustomerNotes()
        Return Find("", Direction.Ascending, False, TopN)
    End Function
    ''' <summary>
    ''' Query by example: the filter comes from this object's own CustomerUID, NoteDate and Note, so
    ''' a caller fills those on a probe object and calls Find on it.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As CustomerNotes()
        Try

            Dim i As Integer

            Dim oNotes() As CustomerNotes = {}
            Dim strSQL As String = ""

            strSQL &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "CustomerUID", strCustomerUID, Main.DataType.oString)
            ' dtNoteDate always holds a value (construction time by default), so the NoteDate
            ' criterion is always passed to BuildSQLStatement.
            strSQL &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "NoteDate", CStr(Me.dtNoteDate), Main.DataType.oDateTime)
            strSQL &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Note", Me.strNote, Main.DataType.oString)

            ' Unless IncludeInactive is set, soft-deleted notes (Active = 0) are excluded.
            If Not IncludeInactive Then strSQL &= Main.BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, Main.DataType.oNumber)

            If strSQL <> "" Then
                ' TopN is concatenated directly; TopN = 100 gives "SELECT TOP 100 * FROM
                ' CustomerNotes WHERE " followed by the fragments.
                strSQL = "SELECT TOP " & TopN & " * FROM CustomerNotes WHERE " & strSQL
            Else
                strSQL = "SELECT TOP " & TopN & " * FROM CustomerNotes " & strSQL
            End If

            ' Cuts the text at the last "AND", also dropping the character just before it: "A AND
            ' B AND " becomes "A AND B".
            If strSQL.IndexOf("AND") <> -1 Then
                strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)
            End If

            ' Ordering is applied only when a column list is given, and that list is always
            ' bracket-quoted.
            If OrderBy <> "" Then
                Select Case Direction
                    Case Direction.Ascending
                        strSQL &= " ORDER BY " & QuoteOrderBy(OrderBy) & " ASC"
                    Case Direction.Descending
                        strSQL &= " ORDER BY " & QuoteOrderBy(OrderBy) & " DESC"
                End Select
            End If

            Dim dsData As DataSet

            dsData = data.ExecuteDataset(data.GetConnectionString, strSQL)

            ' With zero rows this ReDim gives an empty array, so Find returns no elements rather
            ' than Nothing.
            ReDim oNotes(0 To dsData.Tables(0).Rows.Count - 1)

            For i = 0 To dsData.Tables(0).Rows.Count - 1

                oNotes(i) = New CustomerNotes(data)
                ' Each match is re-read by UID, one extra query per row, replacing the
                ' placeholder; an element is Nothing if its row vanished between the two queries.
                oNotes(i) = GetCustomerNote(dsData.Tables(0).Rows(i)("UID"))

            Next

            Return oNotes

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Brackets each comma-separated name: "NoteDate, [Note]" becomes "[NoteDate],[Note]", and
    ''' "a]b" becomes "[a]]b]". A direction word inside the list would become part of a column name,
    ''' so direction must come from the Direction argument.
    ''' </summary>
    Private Function QuoteOrderBy(ByVal OrderBy As String) As String
        Dim parts() As String = OrderBy.Split(","c)
        For i As Integer = 0 To parts.GetUpperBound(0)
            parts(i) = "[" & parts(i).Trim().Trim("["c, "]"c).Replace("]", "]]") & "]"
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' The parameter shadows the strUID field; the loaded values go into the fields of the new
    ''' object. Returns Nothing when no row matches.
    ''' </summary>
    Public Function GetCustomerNote(ByVal strUID As String) As CustomerNotes
        Try

            Dim oNote As New CustomerNotes(data)
            Dim strSQL As String = "SELECT * FROM CustomerNotes WHERE UID = '" & Replace(strUID, "'", "''") & "'"

            Dim dsData As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If dsData.Tables(0).Rows.Count = 0 Then Return Nothing

            oNote.strUID = dsData.Tables(0).Rows(0)("UID").ToString
            oNote.strCustomerUID = dsData.Tables(0).Rows(0)("CustomerUID").ToString
            oNote.dtNoteDate = dsData.Tables(0).Rows(0)("NoteDate").ToString
            oNote.strNote = dsData.Tables(0).Rows(0)("Note").ToString
            ' A DBNull in Active makes Convert.ToBoolean throw.
            oNote.bActive = Convert.ToBoolean(dsData.Tables(0).Rows(0)("Active"))

            Return oNote

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns only active notes for the customer, newest first, loaded from a single query.
    ''' </summary>
    Public Function GetCustomerNotes(ByVal CustomerID As String) As CustomerNotes()
        Try

            Dim oNotes() As CustomerNotes = {}
            Dim strSQL As String = "SELECT * FROM CustomerNotes WHERE CustomerUID = '" & Replace(CustomerID, "'", "''") & "' AND Active = 1 ORDER BY NoteDate DESC"

            Dim dsData As DataSet = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If dsData.Tables(0).Rows.Count = 0 Then Return oNotes

            ReDim oNotes(0 To dsData.Tables(0).Rows.Count - 1)

            For n As Integer = 0 To dsData.Tables(0).Rows.Count - 1

                ' The array ends with one slot per row; each ReDim Preserve keeps it sized to the
                ' notes filled so far.
                ReDim Preserve oNotes(0 To n)

                oNotes(n) = New CustomerNotes(data)
                oNotes(n).strUID = dsData.Tables(0).Rows(n)("UID").ToString
                oNotes(n).strCustomerUID = dsData.Tables(0).Rows(n)("CustomerUID").ToString
                oNotes(n).dtNoteDate = dsData.Tables(0).Rows(n)("NoteDate").ToString
                oNotes(n).strNote = dsData.Tables(0).Rows(n)("Note").ToString
                oNotes(n).bActive = Convert.ToBoolean(dsData.Tables(0).Rows(n)("Active"))

            Next

            Return oNotes

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Without MakePermanent a delete is soft: the row stays with Active = 0, so Find with
    ''' IncludeInactive still sees it and UnDelete can restore it.
    ''' </summary>
    Public Sub Delete(ByVal CustomerNote As CustomerNotes)
        Delete(CustomerNote, False)
    End Sub
    Public Sub Delete(ByVal CustomerNote As CustomerNotes, ByVal MakePermanent As Boolean)
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            If MakePermanent Then
                strSQL = "DELETE FROM CustomerNotes WHERE UID = '" & CustomerNote.UID & "'"
            Else
                strSQL = "UPDATE CustomerNotes SET Active = 0 WHERE UID = '" & CustomerNote.UID & "'"
            End If

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reverses a soft delete by setting Active back to 1; it has no effect on a row removed
    ''' permanently.
    ''' </summary>
    Public Sub UnDelete(ByVal CustomerNote As CustomerNotes)
        Try

            Dim bSuccess As Boolean
            Dim strSQL As String = ""

            strSQL = "UPDATE CustomerNotes SET Active = 1 WHERE UID = '" & CustomerNote.UID & "'"

            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not bSuccess Then Throw data.LastDataError.GetException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        data = DataObject
    End Sub

End Class
#End Region
#Region "Data Set Helper"
''' <summary>
''' Parses delimited name/value text into Fields entries reachable by position or by name; the
''' DataSet property only returns the raw text last passed to Create.
''' </summary>
Public Class DataSetHelper

    Private m_Data As String = ""
    ''' <summary>
    ''' Stays Nothing until Create finds at least one pair.
    ''' </summary>
    Friend fld() As Fields

    Public ReadOnly Property DataSet() As String
        Get
            Return m_Data
        End Get
    End Property

    ''' <summary>
    ''' GetUpperBound returns -1 for a Nothing array, so this gives 0 before any pair is parsed.
    ''' </summary>
    Public ReadOnly Property FieldCount() As Integer
        Get
            Return GetUpperBound(fld) + 1
        End Get
    End Property

    ''' <summary>
    ''' An out-of-range index, or a Nothing array, returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Fields(ByVal index As Integer) As Fields
        Get
            Try
                Return fld(index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the first field with that name. A missing name lets the loop run to one past the
    ''' end, fld(i) throws, and an empty Fields is returned instead of Nothing; a Nothing array
    ''' takes the same route.
    ''' </summary>
    Default Public ReadOnly Property Fields(ByVal name As String) As Fields
        Get
            Try
                Dim i As Integer = 0
                For i = 0 To fld.GetUpperBound(0)
                    If fld(i).Name = name Then Exit For
                Next
                Return fld(i)
            Catch ex As Exception
                Return New Fields
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Replaces all fields and returns Me for chaining. With data "a=1;b=x=y;c", field delimiter
    ''' ";" and value delimiter "=", it yields a = "1" and b = "x=y", and skips "c".
    ''' </summary>
    Public Function Create(ByVal data As String, ByVal fieldDelimeter As String, ByVal valueDelimeter As String) As DataSetHelper
        Try

            ' Resetting first means a second Create replaces the earlier fields instead of adding
            ' to them.
            fld = Nothing
            m_Data = data

            Dim strFields() As String = Split(data, fieldDelimeter, , CompareMethod.Binary)

            Dim i As Integer = 0

            For i = 0 To strFields.GetUpperBound(0)

                If strFields(i) <> "" And strFields(i).Contains(valueDelimeter) Then
                    ' The split is at the first value delimiter only, so the value may contain
                    ' further delimiters.
                    Dim name As String = strFields(i).Substring(0, strFields(i).IndexOf(valueDelimeter))
                    Dim value As String = strFields(i).Substring(strFields(i).IndexOf(valueDelimeter) + valueDelimeter.Length)

                    ' On the first pair GetUpperBound gives -1, so this creates a one-element
                    ' array; each later pair adds one slot.
                    ReDim Preserve fld(GetUpperBound(fld) + 1)

                    fld(GetUpperBound(fld)) = New Fields
                    fld(fld.GetUpperBound(0)).Name = name
                    fld(fld.GetUpperBound(0)).Value = value
                End If

            Next

            Return Me

        Catch ex As Exception
            ' Any failure returns Nothing rather than raising, so callers must check the result.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A Fields() array is accepted here as Object() through array covariance; a Nothing array
    ''' throws inside and is reported as -1.
    ''' </summary>
    Private Function GetUpperBound(ByVal array() As Object) As Integer
        Try
            Return array.GetUpperBound(0)
        Catch
            Return -1
        End Try
    End Function
End Class
#End Region
#Region "DataSet Field Class"
''' <summary>
''' A name/value pair filled by DataSetHelper.Create; its strings default to empty, so the empty
''' instance from a failed name lookup reads as blank text, not Nothing.
''' </summary>
Public Class Fields

    Private m_Name As String = ""
    Private m_Value As String = ""
    Private m_Index As Integer = 0

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return m_Index
        End Get
        Set(ByVal value As Integer)
            m_Index = value
        End Set
    End Property

End Class
#End Region
