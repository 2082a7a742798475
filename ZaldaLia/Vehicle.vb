Imports System.Drawing

Public Class Vehicle

    ''' <summary>
    ''' Helper used for every database call in this class. It comes from the constructor or
    ''' DataConnection, and GetVehicle passes it to each Vehicle it builds, so results share the
    ''' caller's connection.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper
    ''' <summary>
    ''' Row key. Only AddNew and GetVehicle set it, and Update, Delete, UnDelete and the image
    ''' writers all target the row whose UID equals it.
    ''' </summary>
    Private strUID As String = ""

    Public Property VIN As String = ""
    Public Property Year As String = ""
    Public Property Make As String = ""
    Public Property Model As String = ""
    Public Property Body As String = ""
    Public Property InteriorColor As String = ""
    Public Property ExteriorColor As String = ""
    Public Property Mileage As String = ""
    Public Property Features As String = ""
    Public Property TagNumber As String = ""
    Public Property Notes As String = ""
    ''' <summary>
    ''' Each image slot keeps the Image last assigned and its TIFF-encoded bytes. Only the byte
    ''' arrays are read back by the getters and written to the database, and GetVehicle fills only
    ''' the arrays.
    ''' </summary>
    Private binPicture As Image
    Private binPicArray As Byte()
    Private binPicture2 As Image
    Private binPicArray2 As Byte()
    Private binAddImage As Image
    Private binAddImage2 As Image
    Private binAddImageArray As Byte()
    Private binAddImageArray2 As Byte()
    Public Property TitleImageS1Path As String
    Public Property TitleImageS2Path As String
    ''' <summary>
    ''' AdditionalImage1Path and AdditionalImage2Path are stored in the AddImage1Path and
    ''' AddImage2Path columns by AddNew and Update, and read back by GetVehicle.
    ''' </summary>
    Public Property AdditionalImage1Path As String
    Public Property AdditionalImage2Path As String
    ''' <summary>
    ''' Loaded by GetVehicle. Delete(False) and UnDelete write the Active column directly, and
    ''' neither changes this property on the object.
    ''' </summary>
    Public Property Active As Boolean = True
    ''' <summary>
    ''' Filled only by GetVehicle from the LastUsed column; nothing in this class writes that
    ''' column.
    ''' </summary>
    Dim dtLastUsed As DateTime

#Region "Properties"

    ''' <summary>
    ''' Replacing the helper redirects every later query made by this instance, including the image
    ''' writers.
    ''' </summary>
    Public Property DataConnection() As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(value As PeldaLin.PeldaLinHelper)
            data = value
        End Set
    End Property

    Public ReadOnly Property LastUsed As DateTime
        Get
            Return dtLastUsed
        End Get
    End Property

    Public ReadOnly Property UID As String
        Get
            Return strUID
        End Get
    End Property

    ''' <summary>
    ''' The getter decodes a fresh Image from the stored bytes on each read rather than returning
    ''' the assigned object, so a caller gets the TIFF round-trip of what was set, or Nothing when
    ''' no bytes are held.
    ''' </summary>
    Public Property TitleImageS1() As Image
        Get
            Return GetPicture(binPicArray)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    ' The TIFF bytes saved here are what AddPictureS1 later sends to the
                    ' TitleImageS1 column. Assigning Nothing instead clears the array, so the next
                    ' AddNew or Update blanks the column.
                    value.Save(ms, Imaging.ImageFormat.Tiff)
                    binPicArray = ms.ToArray
                    binPicture = value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binPicArray = Nothing
                binPicture = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as TitleImageS1 for the second slot, backed by binPicArray2 and the
    ''' TitleImageS2 column.
    ''' </summary>
    Public Property TitleImageS2() As Image
        Get
            Return GetPicture(binPicArray2)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    value.Save(ms, Imaging.ImageFormat.Tiff)
                    binPicArray2 = ms.ToArray
                    binPicture2 = value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binPicArray2 = Nothing
                binPicture2 = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as TitleImageS1, backed by binAddImageArray and the AddImage1 column.
    ''' </summary>
    Public Property AdditionalImage1() As Image
        Get
            Return GetPicture(binAddImageArray)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    value.Save(ms, Imaging.ImageFormat.Tiff)
                    binAddImageArray = ms.ToArray
                    binAddImage = value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binAddImageArray = Nothing
                binAddImage = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as TitleImageS1, backed by binAddImageArray2 and the AddImage2 column.
    ''' </summary>
    Public Property AdditionalImage2() As Image
        Get
            Return GetPicture(binAddImageArray2)
        End Get
        Set(ByVal value As Image)
            If Not IsNothing(value) Then
                Try
                    Dim ms As New System.IO.MemoryStream
                    value.Save(ms, Imaging.ImageFormat.Tiff)
                    binAddImageArray2 = ms.ToArray
                    binAddImage2 = value
                    ms.Flush()
                    ms.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binAddImageArray2 = Nothing
                binAddImage2 = Nothing
            End If
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Turns stored bytes into an Image; a Nothing array gives Nothing without touching a stream.
    ''' </summary>
    Private Function GetPicture(ByVal PictureData As Byte()) As Image
        Try
            If Not IsNothing(PictureData) Then
                Dim ms As New System.IO.MemoryStream
                ' The stream is left open because GDI+ needs the source stream of an
                ' Image.FromStream image to stay open for that image's lifetime.
                ms.Write(PictureData, 0, PictureData.Length)
                Return System.Drawing.Image.FromStream(ms)
            Else
                Return Nothing
            End If
        Catch ex As Exception When Err.Number <> 5
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes binPicArray to the TitleImageS1 column of the row keyed by UID, so UID must already
    ''' name an existing row. AddNew and Update call it only after their main query succeeds.
    ''' </summary>
    Private Sub AddPictureS1()
        Try
            Dim StoreImg As Boolean
            Dim NullImg As Boolean
            If Not IsNothing(binPicArray) Then
                ' A zero-length array leaves the column untouched, unlike Nothing, which blanks it
                ' in the Else branch.
                If binPicArray.Length > 0 Then
                    StoreImg = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Vehicles SET TitleImageS1 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binPicArray)
                    ' The helper signals failure through a False return plus LastDataError.
                    ' Turning that into an exception makes AddNew and Update stop at the first
                    ' image that fails.
                    If Not StoreImg Then Throw data.LastDataError.GetException
                End If
            Else
                NullImg = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Vehicles SET TitleImageS1 = '' WHERE UID = '" & UID & "'")
                If Not NullImg Then Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddPictureS1 for binPicArray2 and the TitleImageS2 column.
    ''' </summary>
    Private Sub AddPictureS2()
        Try
            Dim StoreImg As Boolean
            Dim NullImg As Boolean
            If Not IsNothing(binPicArray2) Then
                If binPicArray2.Length > 0 Then
                    StoreImg = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Vehicles SET TitleImageS2 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binPicArray2)
                    If Not StoreImg Then Throw data.LastDataError.GetException
                End If
            Else
                NullImg = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Vehicles SET TitleImageS2 = '' WHERE UID = '" & UID & "'")
                If Not NullImg Then Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddPictureS1 for binAddImageArray and the AddImage1 column.
    ''' </summary>
    Private Sub AddAdditionalImage1()
        Try
            Dim StoreImg As Boolean
            Dim NullImg As Boolean
            If Not IsNothing(binAddImageArray) Then
                If binAddImageArray.Length > 0 Then
                    StoreImg = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Vehicles SET AddImage1 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binAddImageArray)
                    If Not StoreImg Then Throw data.LastDataError.GetException
                End If
            Else
                NullImg = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Vehicles SET AddImage1 = '' WHERE UID = '" & UID & "'")
                If Not NullImg Then Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddPictureS1 for binAddImageArray2 and the AddImage2 column.
    ''' </summary>
    Private Sub AddAdditionalImage2()
        Try
            Dim StoreImg As Boolean
            Dim NullImg As Boolean
            If Not IsNothing(binAddImageArray2) Then
                If binAddImageArray2.Length > 0 Then
                    StoreImg = data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Vehicles SET AddImage2 = @PICTURE WHERE UID = '" & UID & "'", "@PICTURE", binAddImageArray2)
                    If Not StoreImg Then Throw data.LastDataError.GetException
                End If
            Else
                NullImg = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Vehicles SET AddImage2 = '' WHERE UID = '" & UID & "'")
                If Not NullImg Then Throw data.LastDataError.GetException
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Inserts under a freshly generated GUID.
    ''' </summary>
    Public Sub AddNew()
        Try
            AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' With OverrideUID True, the row is inserted under the UID this object already holds, for
    ''' example one loaded by GetVehicle; otherwise it gets a new GUID.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Dim Query As String
        Dim strNewUID As String
        Try
            Dim bSuccess As Boolean
            If Not OverrideUID Then
                strNewUID = Guid.NewGuid.ToString
            Else
                strNewUID = strUID
            End If
            Query = ""
            Query &= "INSERT INTO Vehicles ("
            Query &= "UID"
            Query &= ",VIN"
            Query &= ",Year"
            Query &= ",Make"
            Query &= ",Model"
            Query &= ",Body"
            Query &= ",InteriorColor"
            Query &= ",ExteriorColor"
            Query &= ",Mileage"
            Query &= ",Features"
            Query &= ",TagNumber"
            Query &= ",Notes"
            Query &= ",AddImage1Path"
            Query &= ",AddImage2Path"
            Query &= ")"
            ' Values follow the same order as the column list above, so a new column must be added
            ' to both lists at the same position.
            Query &= " VALUES('" & strNewUID & "'"
            Query &= ",'" & rq(VIN) & "'"
            Query &= ",'" & rq(Year) & "'"
            Query &= ",'" & rq(Make) & "'"
            Query &= ",'" & rq(Model) & "'"
            Query &= ",'" & rq(Body) & "'"
            Query &= ",'" & rq(InteriorColor) & "'"
            Query &= ",'" & rq(ExteriorColor) & "'"
            Query &= ",'" & rq(Mileage) & "'"
            Query &= ",'" & rq(Features) & "'"
            Query &= ",'" & rq(TagNumber) & "'"
            Query &= ",'" & rq(Notes) & "'"
            Query &= ",'" & rq(AdditionalImage1Path) & "'"
            Query &= ",'" & rq(AdditionalImage2Path) & "'"
            Query &= ")"
            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, Query)
            If Not bSuccess Then Throw data.LastDataError.GetException
            ' The key is stored only after the insert succeeds, so a failed insert leaves UID as
            ' it was. The image writers below need it because they update by UID.
            strUID = strNewUID
            ' The images go in through separate UPDATE statements once the row exists. If one
            ' fails, the row and any images already written stay in the table while the exception
            ' propagates.
            AddPictureS1()
            AddPictureS2()
            AddAdditionalImage1()
            AddAdditionalImage2()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every text column and both additional image paths of the row keyed by UID, then all
    ''' four images. Empty properties are saved as empty strings, not skipped.
    ''' </summary>
    Public Sub Update()
        Try
            Dim bSuccess As Boolean
            Dim Query As String = ""
            Query = "UPDATE Vehicles SET VIN = '" & rq(VIN) & "'"
            Query &= ",Year = '" & rq(Year) & "'"
            Query &= ",Make = '" & rq(Make) & "'"
            Query &= ",Model = '" & rq(Model) & "'"
            Query &= ",Body = '" & rq(Body) & "'"
            Query &= ",InteriorColor = '" & rq(InteriorColor) & "'"
            Query &= ",ExteriorColor = '" & rq(ExteriorColor) & "'"
            Query &= ",Mileage = '" & rq(Mileage) & "'"
            Query &= ",Features = '" & rq(Features) & "'"
            Query &= ",TagNumber = '" & rq(TagNumber) & "'"
            Query &= ",Notes = '" & rq(Notes) & "'"
            Query &= ",AddImage1Path = '" & rq(AdditionalImage1Path) & "'"
            Query &= ",AddImage2Path = '" & rq(AdditionalImage2Path) & "'"
            Query &= " WHERE UID = '" & UID & "'"
            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, Query)
            If Not bSuccess Then Throw data.LastDataError.GetException
            AddPictureS1()
            AddPictureS2()
            AddAdditionalImage1()
            AddAdditionalImage2()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The overload chain fills in defaults: Find() becomes Find("", Ascending, False, 100), so it
    ''' returns at most 100 active vehicles with no ORDER BY.
    ''' </summary>
    Public Function Find() As Vehicle()
        Return Find("")
    End Function

    Public Function Find(ByVal OrderBy As String) As Vehicle()
        Return Find(OrderBy, Direction.Ascending)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Vehicle.Direction) As Vehicle()
        Return Find(OrderBy, Direction, False)
    End Function

    Public Function Find(ByVal OrderBy As String, ByVal Direction As Vehicle.Direction, ByVal IncludeInactive As Boolean) As Vehicle()
        Return Find(OrderBy, Direction, IncludeInactive, 100)
    End Function

    ''' <summary>
    ''' Limits the count only, using active rows and no ORDER BY.
    ''' </summary>
    Public Function Find(ByVal TopN As Integer) As Vehicle()
        Return Find("", Direction.Ascending, False, TopN)
    End Function

    ''' <summary>
    ''' Uses this instance as a query by example: VIN, Year, Make, Model, Body, both colors and
    ''' TagNumber go to BuildSQLStatement as criteria, while Mileage, Features and Notes never
    ''' filter.
    ''' </summary>
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Vehicle.Direction, ByVal IncludeInactive As Boolean, ByVal TopN As Integer) As Vehicle()
        Try
            ' Zero means no practical limit: TopN 0 becomes TOP 1000000000.
            If TopN = 0 Then TopN = 1000000000
            Dim items(-1) As Vehicle
            Dim ds As DataSet
            Dim i As Integer
            Dim Query As String = ""
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "VIN", VIN, DataType.oString)
            ' Year is passed with DataType.oNumber, while the other criteria use oString.
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Year", Year, DataType.oNumber)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Make", Make, DataType.oString)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Model", Model, DataType.oString)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Body", Body, DataType.oString)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "InteriorColor", InteriorColor, DataType.oString)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "ExteriorColor", ExteriorColor, DataType.oString)
            Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "TagNumber", TagNumber, DataType.oString)
            ' Unless IncludeInactive is set, only rows with Active = 1 are included, which hides
            ' rows soft-deleted by Delete(False).
            If Not IncludeInactive Then
                Query &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Active", 1, DataType.oNumber)
            End If
            If Query <> "" Then
                Query = "SELECT TOP " & TopN & " * FROM Vehicles WHERE " & Query
            Else
                Query = "SELECT TOP " & TopN & " * FROM Vehicles " & Query
            End If
            ' Cuts the text just before the last "AND", dropping that word and the character
            ' before it. For example, "A AND B AND" has its last AND at index 8, so Substring(0,
            ' 7) leaves "A AND B". It runs only when "AND" appears somewhere.
            If Query.IndexOf("AND") <> -1 Then Query = Query.Substring(0, Query.LastIndexOf("AND") - 1)
            If OrderBy <> "" Then
                ' OrderBy is placed into the SQL as text, so it is accepted only when every
                ' comma-separated name is in SortableColumns.
                If Not IsSortableColumnList(OrderBy) Then Throw New ArgumentException("Unknown sort column.", "OrderBy")
                Select Case Direction
                    Case Vehicle.Direction.Ascending
                        ' The direction keyword follows the whole list, so in SQL it binds to the
                        ' last column only: "Make, Year" with Descending sorts Make ascending and
                        ' Year descending. A Direction value other than 1 or 2 adds no ORDER BY.
                        Query &= " ORDER BY " & OrderBy & " ASC"
                    Case Vehicle.Direction.Descending
                        Query &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If
            ds = data.ExecuteDataset(data.GetConnectionString, Query)
            ' With zero rows this is ReDim items(-1), an empty array, so Find returns an empty
            ' array rather than Nothing.
            ReDim items(ds.Tables(0).Rows.Count - 1)
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Each row is reloaded by UID through GetVehicle, so every result carries its
                ' images and LastUsed, at the cost of one extra query per row. An entry is Nothing
                ' if its row vanished between the two queries.
                items(i) = New Vehicle(data)
                items(i) = GetVehicle(ds.Tables(0).Rows(i)("UID"))
            Next
            Return items
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds and returns a new Vehicle that shares this instance's helper, or Nothing when no row
    ''' has that UID. The parameter hides the strUID field, so this instance is left unchanged.
    ''' </summary>
    Public Function GetVehicle(ByVal strUID As String) As Vehicle
        Try
            Dim item As New Vehicle(data)
            Dim ds As DataSet
            Dim Query As String = "SELECT TOP 1 * FROM Vehicles WHERE UID = '" & rq(strUID) & "'"
            ds = data.ExecuteDataset(data.GetConnectionString, Query)
            If ds.Tables(0).Rows.Count = 0 Then Return Nothing
            ' Text columns are read through ToString, so database NULLs become empty strings. The
            ' image, path, LastUsed and Active columns below are assigned without that conversion.
            item.strUID = ds.Tables(0).Rows(0)("UID").ToString
            item.VIN = ds.Tables(0).Rows(0)("VIN").ToString
            item.Year = ds.Tables(0).Rows(0)("Year").ToString
            item.Make = ds.Tables(0).Rows(0)("Make").ToString
            item.Model = ds.Tables(0).Rows(0)("Model").ToString
            item.Body = ds.Tables(0).Rows(0)("Body").ToString
            item.InteriorColor = ds.Tables(0).Rows(0)("InteriorColor").ToString
            item.ExteriorColor = ds.Tables(0).Rows(0)("ExteriorColor").ToString
            item.Mileage = ds.Tables(0).Rows(0)("Mileage").ToString
            item.Features = ds.Tables(0).Rows(0)("Features").ToString
            item.TagNumber = ds.Tables(0).Rows(0)("TagNumber").ToString
            item.Notes = ds.Tables(0).Rows(0)("Notes").ToString
            ' Raw column values go straight into the byte arrays; the Image properties decode them
            ' only when read.
            item.binPicArray = ds.Tables(0).Rows(0)("TitleImageS1")
            item.binPicArray2 = ds.Tables(0).Rows(0)("TitleImageS2")
            item.binAddImageArray = ds.Tables(0).Rows(0)("AddImage1")
            item.binAddImageArray2 = ds.Tables(0).Rows(0)("AddImage2")
            item.AdditionalImage1Path = ds.Tables(0).Rows(0)("AddImage1Path")
            item.AdditionalImage2Path = ds.Tables(0).Rows(0)("AddImage2Path")
            item.dtLastUsed = ds.Tables(0).Rows(0)("LastUsed")
            item.Active = Convert.ToBoolean(ds.Tables(0).Rows(0)("Active"))
            Return item
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Defaults to the soft delete.
    ''' </summary>
    Public Sub Delete()
        Try
            Delete(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' False only sets Active to 0, so UnDelete can restore the row, and Find still returns it when
    ''' IncludeInactive is True. True removes the row, images included.
    ''' </summary>
    Public Sub Delete(ByVal MakePermanent As Boolean)
        Try
            Dim bSuccess As Boolean
            Dim Query As String = ""
            If MakePermanent Then
                Query = "DELETE FROM Vehicles WHERE UID = '" & strUID & "'"
            Else
                Query = "UPDATE Vehicles SET Active = 0 WHERE UID = '" & strUID & "'"
            End If
            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, Query)
            If Not bSuccess Then Throw data.LastDataError.GetException
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets Active back to 1 in the database; this object's Active property is not updated.
    ''' </summary>
    Public Sub UnDelete()
        Try
            Dim bSuccess As Boolean
            Dim Query As String = ""
            Query = "UPDATE Vehicles SET Active = 1 WHERE UID = '" & strUID & "'"
            bSuccess = data.ExecuteNonQuery(data.GetConnectionString, Query)
            If Not bSuccess Then Throw data.LastDataError.GetException
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Accepted OrderBy names: every Vehicles column this class reads except the four image
    ''' columns.
    ''' </summary>
    Private Shared ReadOnly SortableColumns As String() = {"UID", "VIN", "Year", "Make", "Model", "Body", "InteriorColor", "ExteriorColor", "Mileage", "Features", "TagNumber", "Notes", "AddImage1Path", "AddImage2Path", "LastUsed", "Active"}

    ''' <summary>
    ''' Each comma-separated part, trimmed, must equal a listed name ignoring case. "make, Year"
    ''' passes, while "Make DESC" or "Make," fails, because that part is not exactly a column name.
    ''' </summary>
    Private Function IsSortableColumnList(ByVal OrderBy As String) As Boolean
        For Each part As String In OrderBy.Split(","c)
            Dim column As String = part.Trim
            If Not Array.Exists(SortableColumns, Function(c) String.Equals(c, column, StringComparison.OrdinalIgnoreCase)) Then Return False
        Next
        Return True
    End Function

    Public Enum Direction
        Ascending = 1
        Descending = 2
    End Enum

    ''' <summary>
    ''' The helper is required: every query method dereferences it, and Find and GetVehicle hand it
    ''' on to the Vehicles they create.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        data = DataObject
    End Sub

End Class
