Option Explicit On 

''' <summary>
''' Check holds one row of the Checks table. Its scalar values are kept as strings, and its six
''' images are kept as TIFF byte arrays. AddNew and Update first write the scalar columns in one
''' statement, then write each image column in its own statement. The Find and Get methods build new
''' Check objects from query results. The class is marked Serializable, and AutoDual gives COM
''' clients a dual class interface.
''' </summary>
<Serializable(), System.Runtime.InteropServices.Guid("B4C4A817-3151-49db-8C3C-A50C6B68DA2C"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class Check

#Region " Variables "

    ''' <summary>
    ''' This is the helper behind every query in the class. It is set by the constructor or
    ''' DataConnection. Every method that reads or writes the database dereferences it, so it must
    ''' be set before any of them is called.
    ''' </summary>
    Private data As PeldaLin.PeldaLinHelper

    Private strUID As String
    Private strTransID As String
    ''' <summary>
    ''' These fields are all String, whatever their prefixes suggest. Numeric or date parsing
    ''' happens only when some getters run, when AddNew or Update builds SQL, or when Find hands the
    ''' values to BuildSQLStatement.
    ''' </summary>
    Private intTransactionNo As String
    Private lngCheckNo As String
    Private dtTransDate As String
    Private dblTransAmount As String
    Private dblTransFee As String
    Private dblTotalAmount As String
    Private strMemo As String
    Private strRawMICR As String
    ''' <summary>
    ''' AddNew writes this Integer unquoted into the DummyMode column. Update and the retrieval
    ''' methods do not touch it.
    ''' </summary>
    Private bDummyMode As Integer
    Private strFeeCharged As String
    Private strFeeExpected As String
    Private strLocationID As String
    Private strCheckType As String

    ''' <summary>
    ''' Each image slot has an Image field and a byte-array field. The getters and the six Add*
    ''' writers use only the byte arrays, so the array is the value that counts.
    ''' </summary>
    Private binPicture As System.Drawing.Image
    Private binPicture2 As System.Drawing.Image
    ''' <summary>
    ''' This array has three states that the Add* writers treat differently. Nothing means the
    ''' column is set to an empty string. An empty array means the column is left as it is. A
    ''' non-empty array is sent as a binary parameter.
    ''' </summary>
    Private binPicArray() As Byte
    Private binPicArray2() As Byte

    Private binBadPicture As System.Drawing.Image
    Private binBadPicture2 As System.Drawing.Image
    Private binBadPicArray() As Byte
    Private binBadPicArray2() As Byte

    Private binAddImage As System.Drawing.Image
    Private binAddImage2 As System.Drawing.Image
    Private binAddImageArray() As Byte
    Private binAddImageArray2() As Byte

#End Region

#Region " Properties "

    ''' <summary>
    ''' The six path properties are plain auto-properties, saved as text columns by AddNew and
    ''' Update. They start as Nothing, and each one passes through rq before being quoted into SQL.
    ''' </summary>
    Public Property CheckImageS1Path() As String
    Public Property CheckImageS2Path() As String
    Public Property BadCheckImageS1Path() As String
    Public Property BadCheckImageS2Path() As String
    Public Property AdditionalImage1Path() As String
    Public Property AdditionalImage2Path() As String
    ''' <summary>
    ''' This defaults to the date the object was created. Find passes it to BuildSQLStatement like
    ''' the string fields, but because it is a Date it is never Nothing.
    ''' </summary>
    Public Property CheckDate() As Date = Today

    Public Property DataConnection() As PeldaLin.PeldaLinHelper
        Get
            Return data
        End Get
        Set(ByVal Value As PeldaLin.PeldaLinHelper)
            data = Value
        End Set
    End Property
    ''' <summary>
    ''' This is read-only from outside. Inside the class, strUID is set by AddNew after a successful
    ''' insert and by Find, GetCheck and GetCheckNoImages. Update, the image writers, Delete and
    ''' TransferCheckTo use it as the CheckID key.
    ''' </summary>
    Public ReadOnly Property UID() As String
        Get
            Return strUID
        End Get
    End Property
    Public Property LocationID() As String
        Get
            Return strLocationID
        End Get
        Set(ByVal Value As String)
            strLocationID = Value
        End Set
    End Property
    Public Property TransID() As String
        Get
            Return strTransID
        End Get
        Set(ByVal Value As String)
            strTransID = Value
        End Set
    End Property
    Public Property CheckNo() As String
        Get
            ' The stored string goes through Int64 and back to String. For example, "007" is
            ' returned as "7", Nothing is returned as "0", and a non-numeric value throws
            ' FormatException here.
            Return Convert.ToInt64(lngCheckNo)
        End Get
        Set(ByVal Value As String)
            Try
                ' The setter stores the value unchecked, so a bad check number only shows up when
                ' the getter or AddNew/Update converts it.
                lngCheckNo = Value
            Catch ex As Exception
                Throw ex
            End Try
        End Set
    End Property
    Public Property TransactionNo() As String
        Get
            Return intTransactionNo
        End Get
        Set(ByVal Value As String)
            intTransactionNo = Value
        End Set
    End Property
    Public Property TransDate() As String
        Get
            Return dtTransDate
        End Get
        Set(ByVal Value As String)
            dtTransDate = Value
        End Set
    End Property
    Public Property TransAmount() As String
        Get
            ' This parses with the current culture and returns the Double as text. For example,
            ' "12.50" comes back as "12.5", and Nothing comes back as "0".
            Return Convert.ToDouble(dblTransAmount)
        End Get
        Set(ByVal Value As String)
            dblTransAmount = Value
        End Set
    End Property
    Public Property FeeExpected() As String
        Get
            Return strFeeExpected
        End Get
        Set(ByVal Value As String)
            strFeeExpected = Value
        End Set
    End Property
    Public Property FeeCharged() As String
        Get
            Return strFeeCharged
        End Get
        Set(ByVal Value As String)
            strFeeCharged = Value
        End Set
    End Property
    Public Property TransFee() As String
        Get
            ' Unlike TransAmount and TotalAmount, the fee is returned exactly as stored, without
            ' numeric conversion.
            Return dblTransFee
        End Get
        Set(ByVal Value As String)
            dblTransFee = Value
        End Set
    End Property
    Public Property TotalAmount() As String
        Get
            ' This uses the same Double round-trip as TransAmount, so non-numeric text throws on
            ' read.
            Return Convert.ToDouble(dblTotalAmount)
        End Get
        Set(ByVal Value As String)
            dblTotalAmount = Value
        End Set
    End Property
    Public Property Memo() As String
        Get
            Return strMemo
        End Get
        Set(ByVal Value As String)
            strMemo = Value
        End Set
    End Property
    Public Property RawMICR() As String
        Get
            Return strRawMICR
        End Get
        Set(ByVal Value As String)
            strRawMICR = Value
        End Set
    End Property
    Public Property CheckType() As String
        Set(ByVal Value As String)
            strCheckType = Value
        End Set
        Get
            Return strCheckType
        End Get
    End Property
    Public Property DummyMode() As Integer
        Set(ByVal Value As Integer)
            bDummyMode = Value
        End Set
        Get
            Return bDummyMode
        End Get
    End Property
    ''' <summary>
    ''' The setter encodes the image to TIFF in memory and keeps the bytes. Each Get decodes a fresh
    ''' Image from those bytes. Changes made to a returned Image are therefore not kept unless the
    ''' image is assigned back.
    ''' </summary>
    Public Property CheckImageS1() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    ' If Save throws, the assignments below never run and the previous bytes stay
                    ' in place.
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    ' The bytes are copied out before the stream is closed.
                    binPicArray = SaveImage.ToArray
                    binPicture = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                ' Clearing to Nothing (not an empty array) makes the next AddNew or Update blank
                ' the CheckImageS1 column.
                binPicArray = Nothing
                binPicture = Nothing
            End If
        End Set
        Get
            Return GetPicture(binPicArray)
        End Get
    End Property
    ''' <summary>
    ''' This is the second-side counterpart of CheckImageS1 and is backed by binPicArray2.
    ''' </summary>
    Public Property CheckImageS2() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    binPicArray2 = SaveImage.ToArray
                    binPicture2 = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binPicArray2 = Nothing
                binPicture2 = Nothing
            End If
        End Set
        Get
            Return GetPicture(binPicArray2)
        End Get
    End Property
    ''' <summary>
    ''' This writes binPicArray to the CheckImageS1 column of the row keyed by UID. AddNew and
    ''' Update call it only after their main statement succeeds, so the row already exists and
    ''' strUID is set. An empty array skips the write entirely.
    ''' </summary>
    Private Sub AddPictureS1()
        Try
            If Not IsNothing(binPicArray) Then

                If binPicArray.Length > 0 Then
                    Dim blnOK As Boolean
                    ' The bytes travel as the @PICTURE parameter rather than inside the SQL text.
                    ' The helper's return value is converted to Boolean to test for success.
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET CheckImageS1 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binPicArray), Boolean)

                    If Not blnOK Then
                        ' On failure, the helper's last recorded error is turned into an
                        ' exception, so the caller sees the data-layer error.
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                ' Reaching this branch means the image was cleared to Nothing, so the column is
                ' overwritten with an empty string literal.
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET CheckImageS1 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This follows the same three-way rule as AddPictureS1, applied to binPicArray2 and the
    ''' CheckImageS2 column.
    ''' </summary>
    Private Sub AddPictureS2()
        Try

            If Not IsNothing(binPicArray2) Then

                If binPicArray2.Length > 0 Then
                    Dim blnOK As Boolean
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET CheckImageS2 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binPicArray2), Boolean)

                    If Not blnOK Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET CheckImageS2 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This works like CheckImageS1, storing TIFF bytes in binBadPicArray for the BadCheckImageS1
    ''' column.
    ''' </summary>
    Public Property BadCheckImageS1() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    binBadPicArray = SaveImage.ToArray
                    binBadPicture = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binBadPicArray = Nothing
                binBadPicture = Nothing
            End If
        End Set
        Get
            Return GetPicture(binBadPicArray)
        End Get
    End Property
    ''' <summary>
    ''' This works like CheckImageS1, storing TIFF bytes in binBadPicArray2 for the BadCheckImageS2
    ''' column.
    ''' </summary>
    Public Property BadCheckImageS2() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    binBadPicArray2 = SaveImage.ToArray
                    binBadPicture2 = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binBadPicArray2 = Nothing
                binBadPicture2 = Nothing
            End If
        End Set
        Get
            Return GetPicture(binBadPicArray2)
        End Get
    End Property
    ''' <summary>
    ''' This writes binBadPicArray to BadCheckImageS1. Nothing blanks the column, empty leaves it
    ''' untouched, and any other value writes it as a parameter.
    ''' </summary>
    Private Sub AddBadPictureS1()
        Try
            If Not IsNothing(binBadPicArray) Then

                If binBadPicArray.Length > 0 Then
                    Dim blnOK As Boolean
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET BadCheckImageS1 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binBadPicArray), Boolean)

                    If Not blnOK Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET BadCheckImageS1 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This writes binBadPicArray2 to BadCheckImageS2, using the same three cases as the other
    ''' image writers.
    ''' </summary>
    Private Sub AddBadPictureS2()
        Try
            If Not IsNothing(binBadPicArray2) Then

                If binBadPicArray2.Length > 0 Then
                    Dim blnOK As Boolean
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET BadCheckImageS2 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binBadPicArray2), Boolean)

                    If Not blnOK Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET BadCheckImageS2 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This works like CheckImageS1, storing TIFF bytes in binAddImageArray, which is persisted to
    ''' the AddImage1 column.
    ''' </summary>
    Public Property AdditionalImage1() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    binAddImageArray = SaveImage.ToArray
                    binAddImage = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binAddImageArray = Nothing
                binAddImage = Nothing
            End If
        End Set
        Get
            Return GetPicture(binAddImageArray)
        End Get
    End Property
    ''' <summary>
    ''' This works like CheckImageS1, storing TIFF bytes in binAddImageArray2, which is persisted to
    ''' the AddImage2 column.
    ''' </summary>
    Public Property AdditionalImage2() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            If Not IsNothing(Value) Then
                Try
                    Dim SaveImage As New System.IO.MemoryStream
                    Value.Save(SaveImage, System.Drawing.Imaging.ImageFormat.Tiff)

                    binAddImageArray2 = SaveImage.ToArray
                    binAddImage2 = Value

                    SaveImage.Flush()
                    SaveImage.Close()
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                binAddImageArray2 = Nothing
                binAddImage2 = Nothing
            End If
        End Set
        Get
            Return GetPicture(binAddImageArray2)
        End Get
    End Property
    Private Sub AddAdditionalImage1()
        Try
            If Not IsNothing(binAddImageArray) Then

                If binAddImageArray.Length > 0 Then
                    Dim blnOK As Boolean
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET AddImage1 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binAddImageArray), Boolean)

                    If Not blnOK Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET AddImage1 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This writes binAddImageArray2 to AddImage2, using the same three cases as the other image
    ''' writers.
    ''' </summary>
    Private Sub AddAdditionalImage2()
        Try
            If Not IsNothing(binAddImageArray2) Then

                If binAddImageArray2.Length > 0 Then
                    Dim blnOK As Boolean
                    blnOK = CType(data.ExecuteBinaryInsert(data.GetConnectionString, "UPDATE Checks SET AddImage2 = @PICTURE WHERE CheckID = '" & rq(Me.UID) & "'", "@PICTURE", Me.binAddImageArray2), Boolean)

                    If Not blnOK Then
                        Throw data.LastDataError.GetException
                    End If
                End If
            Else
                Dim blnOK As Boolean
                blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Checks SET AddImage2 = '' WHERE CheckID = '" & rq(Me.UID) & "'")

                If Not blnOK Then
                    Throw data.LastDataError.GetException
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The text is parsed with the current culture and written back out with the invariant culture,
    ''' so the SQL always uses a dot as the decimal separator. For example, under a culture with
    ''' decimal commas, "12,5" becomes 12.5. Nothing becomes "0", and non-numeric text throws before
    ''' any SQL runs.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal Value As String) As String
        Return Convert.ToDouble(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' This rebuilds an Image from stored bytes through a new MemoryStream. Nothing returns
    ''' Nothing. A decode failure reported as Visual Basic error 5 (ArgumentException) also returns
    ''' Nothing, which covers the empty arrays set by GetCheckNoImages. Any other exception is
    ''' rethrown.
    ''' </summary>
    Private Function GetPicture(ByVal PictureData() As Byte) As System.Drawing.Image
        Try
            If Not IsNothing(PictureData) Then
                Dim Picture As New System.IO.MemoryStream()

                Picture.Write(PictureData, 0, PictureData.Length)

                Return System.Drawing.Image.FromStream(Picture)
            Else
                Return Nothing
            End If
        Catch ex As Exception When Err.Number <> 5
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' Find uses this to choose ASC or DESC. A value other than 1 or 2 adds no ORDER BY clause.
    ''' </summary>
    Public Enum Direction As Integer
        Ascending = 1
        Descending = 2
    End Enum

#End Region

#Region " Methods "

#Region " Data Modifiers "

    ''' <summary>
    ''' This inserts the current values under a freshly generated GUID.
    ''' </summary>
    Public Sub AddNew()
        Try
            Me.AddNew(False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' When OverrideUID is True, the row is inserted under the existing strUID instead of a new
    ''' GUID. Only AddNew and the retrieval methods set strUID, so on a newly constructed object the
    ''' ID would be Nothing.
    ''' </summary>
    Public Sub AddNew(ByVal OverrideUID As Boolean)
        Try
            Dim blnOK As Boolean
            Dim strQuery As String
            Dim ID As String

            If Not OverrideUID Then
                ID = Guid.NewGuid().ToString
            Else
                ID = strUID
            End If


            ' The column list and the VALUES list below must stay in the same order and have the
            ' same count. Adding a column means editing both lists.
            strQuery = "INSERT INTO Checks("
            strQuery &= "CheckID"
            strQuery &= ", LocationID"
            strQuery &= ", TransID"
            strQuery &= ", CheckNo"
            strQuery &= ", TransDate"
            strQuery &= ", TransAmount"
            strQuery &= ", TransFee"
            strQuery &= ", TotalAmount"
            strQuery &= ", RawMICR"
            strQuery &= ", Memo"
            strQuery &= ", DummyMode"
            strQuery &= ", FeeCharged"
            strQuery &= ", FeeExpected"
            strQuery &= ", CheckType"
            strQuery &= ", CheckImageS1Path"
            strQuery &= ", CheckImageS2Path"
            strQuery &= ", BadCheckImageS1Path"
            strQuery &= ", BadCheckImageS2Path"
            strQuery &= ", AddImage1Path"
            strQuery &= ", AddImage2Path"
            strQuery &= ", CheckDate"
            strQuery &= ")"

            strQuery &= " VALUES('" & rq(ID) & "'"
            strQuery &= ",'" & rq(strLocationID) & "'"
            strQuery &= ",'" & rq(strTransID) & "'"
            ' CheckNo is written unquoted as an Int64. Non-numeric text throws here before the
            ' insert is sent, and Nothing becomes 0.
            strQuery &= "," & CStr(Convert.ToInt64(Me.lngCheckNo)) & ""
            ' The date text is formatted by ConvertToDateTime for the database type reported by
            ' LoginInfo, then quoted.
            strQuery &= ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.dtTransDate) & "'"
            ' All three amounts go through SqlNumber, so they are written unquoted and with a dot
            ' as the decimal separator.
            strQuery &= "," & SqlNumber(Me.dblTransAmount) & ""
            strQuery &= "," & SqlNumber(Me.dblTransFee) & ""
            strQuery &= "," & SqlNumber(Me.dblTotalAmount) & ""
            strQuery &= ",'" & rq(Me.strRawMICR) & "'"
            strQuery &= ",'" & rq(Me.strMemo) & "'"
            strQuery &= "," & CStr(Me.bDummyMode) & ""
            strQuery &= ",'" & rq(Me.strFeeCharged) & "'"
            strQuery &= ",'" & rq(Me.strFeeExpected) & "'"
            strQuery &= ",'" & rq(Me.strCheckType) & "'"
            strQuery &= ",'" & rq(Me.CheckImageS1Path) & "'"
            strQuery &= ",'" & rq(Me.CheckImageS2Path) & "'"
            strQuery &= ",'" & rq(Me.BadCheckImageS1Path) & "'"
            strQuery &= ",'" & rq(Me.BadCheckImageS2Path) & "'"
            strQuery &= ",'" & rq(Me.AdditionalImage1Path) & "'"
            strQuery &= ",'" & rq(Me.AdditionalImage2Path) & "'"
            ' CheckDate is turned into text with CStr, which uses the current culture, before
            ' ConvertToDateTime sees it.
            strQuery &= ",'" & ConvertToDateTime(data.LoginInfo.DatabaseType, CStr(Me.CheckDate)) & "'"
            strQuery &= ")"

            ' The scalar columns are written first, in one statement. Image columns need the row
            ' to exist, so they follow only on success.
            blnOK = data.ExecuteNonQuery(data.GetConnectionString, strQuery)

            If Not blnOK Then
                Throw data.LastDataError.GetException
            Else
                ' strUID must be set before the image writers run, because they key their UPDATE
                ' on UID. If an image write throws, the inserted row and any images already
                ' written remain.
                strUID = ID
                Me.AddPictureS1()
                Me.AddPictureS2()
                Me.AddBadPictureS1()
                Me.AddBadPictureS2()
                Me.AddAdditionalImage1()
                Me.AddAdditionalImage2()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This rewrites every scalar column except DummyMode for the row whose CheckID equals strUID.
    ''' It then re-runs all six image writers. An object from GetCheckNoImages carries empty arrays,
    ''' so its images are left alone. One from Find or GetCheck rewrites its loaded images, and an
    ''' image cleared to Nothing is blanked.
    ''' </summary>
    Public Sub Update()
        Try
            Dim blnOK As Boolean
            Dim strQuery As String
            strQuery = "UPDATE Checks SET TransID = '" & rq(strTransID) & "', "
            strQuery &= "LocationID = '" & rq(strLocationID) & "', "
            ' The number conversions here throw on non-numeric text just as in AddNew, so nothing
            ' is sent in that case.
            strQuery &= "CheckNo = " & CStr(Convert.ToInt64(Me.lngCheckNo)) & ", "
            strQuery &= "TransDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, Me.dtTransDate) & "', "
            strQuery &= "TransAmount = " & SqlNumber(Me.dblTransAmount) & ", "
            strQuery &= "TransFee = " & SqlNumber(Me.dblTransFee) & ", "
            strQuery &= "TotalAmount = " & SqlNumber(Me.dblTotalAmount) & ", "
            strQuery &= "RawMICR = '" & rq(Me.strRawMICR) & "', "
            strQuery &= "Memo = '" & rq(Me.strMemo) & "', "
            strQuery &= "FeeCharged = '" & rq(Me.strFeeCharged) & "', "
            strQuery &= "FeeExpected = '" & rq(Me.strFeeExpected) & "', "
            strQuery &= "CheckType = '" & rq(Me.strCheckType) & "', "
            strQuery &= "CheckImageS1Path = '" & rq(Me.CheckImageS1Path) & "', "
            strQuery &= "CheckImageS2Path = '" & rq(Me.CheckImageS2Path) & "', "
            strQuery &= "BadCheckImageS1Path = '" & rq(Me.BadCheckImageS1Path) & "', "
            strQuery &= "BadCheckImageS2Path = '" & rq(Me.BadCheckImageS2Path) & "', "
            strQuery &= "AddImage1Path = '" & rq(Me.AdditionalImage1Path) & "', "
            strQuery &= "AddImage2Path = '" & rq(Me.AdditionalImage2Path) & "', "
            strQuery &= "CheckDate = '" & ConvertToDateTime(data.LoginInfo.DatabaseType, CStr(Me.CheckDate)) & "' "
            strQuery &= "WHERE CheckID = '" & rq(strUID) & "'"

            blnOK = data.ExecuteNonQuery(data.GetConnectionString, strQuery)

            If Not blnOK Then
                Throw data.LastDataError.GetException
            Else
                Me.AddPictureS1()
                Me.AddPictureS2()
                Me.AddBadPictureS1()
                Me.AddBadPictureS2()
                Me.AddAdditionalImage1()
                Me.AddAdditionalImage2()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Data Retrieval "

    ''' <summary>
    ''' With no arguments, the search has no ordering and returns at most 100 rows. The criteria
    ''' come from this object's own fields.
    ''' </summary>
    Public Function Find() As Check()
        Return Me.Find("", Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String) As Check()
        Return Me.Find(OrderBy, Direction.Ascending)
    End Function
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction) As Check()
        Return Me.Find(OrderBy, Direction, 100)
    End Function
    ''' <summary>
    ''' This overload passes TopN straight through, so 0 becomes the effectively unlimited cap used
    ''' below.
    ''' </summary>
    Public Function Find(ByVal TopN As Integer) As Check()
        Return Me.Find("", Direction.Ascending, TopN)
    End Function
    Public Function Find(ByVal OrderBy As String, ByVal Direction As Direction, ByVal TopN As Integer) As Check()
        Try
            ' A TopN of 0 means "no practical limit" and becomes 1000000000 in the TOP clause.
            ' Negative values are passed through unchanged.
            If TopN = 0 Then TopN = 1000000000
            Dim Results() As Check
            ' This starts as an empty array. It is replaced once the row count is known.
            ReDim Results(0 To -1)

            Dim strSQL As String
            strSQL = ""
            ' Each call adds a fragment built from the current object's field. The object
            ' therefore acts as a search template, and BuildSQLStatement decides what an unset
            ' field contributes.
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CheckNo", Me.lngCheckNo, Main.DataType.oNumber)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Checks.TransDate", Me.dtTransDate, Main.DataType.oDateTime)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "TransAmount", Me.dblTransAmount, Main.DataType.oNumber)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "TransFee", Me.dblTransFee, Main.DataType.oNumber)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "TotalAmount", Me.dblTotalAmount, Main.DataType.oNumber)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "Memo", Me.strMemo, Main.DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeCharged", Me.strFeeCharged, Main.DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "FeeExpected", Me.strFeeExpected, Main.DataType.oString)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "TransactionNo", Me.intTransactionNo, Main.DataType.oNumber)
            strSQL &= BuildSQLStatement(data.LoginInfo.DatabaseType, "CheckDate", Me.CheckDate, Main.DataType.oDateTime)

            If strSQL <> "" Then
                ' Checks is inner-joined to Transactions on TransID, so a check without a matching
                ' transaction row is not returned.
                strSQL = "SELECT TOP " & CStr(TopN) & " * FROM Checks INNER JOIN Transactions ON Transactions.TransID = Checks.TransID WHERE " & strSQL
            Else
                strSQL = "SELECT TOP " & CStr(TopN) & " * FROM Checks INNER JOIN Transactions ON Transactions.TransID = Checks.TransID" & strSQL
            End If

            ' This cuts the text from the last "AND", one character earlier so that the space
            ' before it also goes. For example, "... WHERE CheckNo = 5 AND " becomes "... WHERE
            ' CheckNo = 5". The search is case-sensitive and matches "AND" anywhere in the text.
            If strSQL.IndexOf("AND") <> -1 Then strSQL = strSQL.Substring(0, strSQL.LastIndexOf("AND") - 1)

            ' OrderBy is appended exactly as given after the ORDER BY keyword.
            If OrderBy <> "" Then
                Select Case Direction
                    Case Check.Direction.Ascending
                        strSQL &= " ORDER BY " & OrderBy & " ASC"
                    Case Check.Direction.Descending
                        strSQL &= " ORDER BY " & OrderBy & " DESC"
                End Select
            End If

            Dim ds As DataSet
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            ' The array is sized to the row count. Zero rows gives (0 To -1), which is an empty
            ' array.
            ReDim Results(0 To ds.Tables(0).Rows.Count - 1)

            For I As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ' Every result shares this object's data helper, so it can be updated or searched
                ' without further setup.
                Results(I) = New Check(data)
                Results(I).strUID = CStr(ds.Tables(0).Rows(I)("CheckID"))

                ' Only these columns and RawMICR are tested for NULL. Memo, LocationID, CheckType,
                ' the paths, CheckDate and the six image columns are read directly. A NULL in any
                ' of them makes CStr, CDate or CType throw, which ends the whole Find.
                If Not IsDBNull(ds.Tables(0).Rows(I)("TransactionNo")) Then Results(I).TransactionNo = CStr(ds.Tables(0).Rows(I)("TransactionNo"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("TransID")) Then Results(I).TransID = CStr(ds.Tables(0).Rows(I)("TransID"))
                ' Assigning through the property setters stores the raw text. Numeric conversion
                ' happens later, in the getters or in Update.
                If Not IsDBNull(ds.Tables(0).Rows(I)("CheckNo")) Then Results(I).CheckNo = CStr(ds.Tables(0).Rows(I)("CheckNo"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("TransDate")) Then Results(I).TransDate = CStr(ds.Tables(0).Rows(I)("TransDate"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("TransAmount")) Then Results(I).TransAmount = CStr(ds.Tables(0).Rows(I)("TransAmount"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("FeeCharged")) Then Results(I).FeeCharged = CStr(ds.Tables(0).Rows(I)("FeeCharged"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("FeeExpected")) Then Results(I).FeeExpected = CStr(ds.Tables(0).Rows(I)("FeeExpected"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("TransFee")) Then Results(I).TransFee = CStr(ds.Tables(0).Rows(I)("TransFee"))
                If Not IsDBNull(ds.Tables(0).Rows(I)("TotalAmount")) Then Results(I).TotalAmount = CStr(ds.Tables(0).Rows(I)("TotalAmount"))
                Results(I).Memo = CStr(ds.Tables(0).Rows(I)("Memo"))

                ' Image columns are loaded as raw bytes and only decoded when a getter is read.
                ' Every Find row therefore carries all six image payloads.
                Results(I).binPicArray = CType(ds.Tables(0).Rows(I)("CheckImageS1"), Byte())
                Results(I).binPicArray2 = CType(ds.Tables(0).Rows(I)("CheckImageS2"), Byte())

                Results(I).binBadPicArray = CType(ds.Tables(0).Rows(I)("BadCheckImageS1"), Byte())
                Results(I).binBadPicArray2 = CType(ds.Tables(0).Rows(I)("BadCheckImageS2"), Byte())

                Results(I).binAddImageArray = CType(ds.Tables(0).Rows(I)("AddImage1"), Byte())
                Results(I).binAddImageArray2 = CType(ds.Tables(0).Rows(I)("AddImage2"), Byte())

                If Not IsDBNull(ds.Tables(0).Rows(I)("RawMICR")) Then Results(I).RawMICR = CStr(ds.Tables(0).Rows(I)("RawMICR"))
                Results(I).LocationID = CStr(ds.Tables(0).Rows(I)("LocationID"))
                Results(I).CheckType = CStr(ds.Tables(0).Rows(I)("CheckType"))
                Results(I).CheckImageS1Path = CStr(ds.Tables(0).Rows(I)("CheckImageS1Path"))
                Results(I).CheckImageS2Path = CStr(ds.Tables(0).Rows(I)("CheckImageS2Path"))
                Results(I).BadCheckImageS1Path = CStr(ds.Tables(0).Rows(I)("BadCheckImageS1Path"))
                Results(I).BadCheckImageS2Path = CStr(ds.Tables(0).Rows(I)("BadCheckImageS2Path"))
                Results(I).AdditionalImage1Path = CStr(ds.Tables(0).Rows(I)("AddImage1Path"))
                Results(I).AdditionalImage2Path = CStr(ds.Tables(0).Rows(I)("AddImage2Path"))
                Results(I).CheckDate = CDate(ds.Tables(0).Rows(I)("CheckDate"))
            Next
            Return Results
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' This loads one check by CheckID from Checks alone, without a join. It returns Nothing when
    ''' no row matches. This instance supplies only the data helper, and the returned Item is a
    ''' separate object.
    ''' </summary>
    Public Function GetCheck(ByVal UID As String) As Check
        Try
            Dim Item As New Check(data)

            Dim strSQL As String
            strSQL = "SELECT TOP 1 * FROM Checks WHERE Checks.CheckID = '" & rq(UID) & "'"

            Dim ds As DataSet
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)


            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            Item.strUID = CStr(ds.Tables(0).Rows(0)("CheckID"))
            If Not IsDBNull(ds.Tables(0).Rows(0)("TransID")) Then
                Item.TransID = CStr(ds.Tables(0).Rows(0)("TransID"))
                ' Because there is no join, TransactionNo comes from a second query. It is "0"
                ' when no Transactions row has that TransID.
                Item.TransactionNo = CStr(Me.GetTransactionNo(CStr(ds.Tables(0).Rows(0)("TransID"))))
            End If
            ' Apart from TransID, every column is read without an IsDBNull test, so a NULL throws.
            Item.CheckNo = CStr(ds.Tables(0).Rows(0)("CheckNo"))
            Item.TransDate = CStr(ds.Tables(0).Rows(0)("TransDate"))
            Item.TransAmount = CStr(ds.Tables(0).Rows(0)("TransAmount"))

            Item.FeeExpected = CStr(ds.Tables(0).Rows(0)("FeeExpected"))
            Item.FeeCharged = CStr(ds.Tables(0).Rows(0)("FeeCharged"))

            Item.TransFee = CStr(ds.Tables(0).Rows(0)("TransFee"))
            Item.TotalAmount = CStr(ds.Tables(0).Rows(0)("TotalAmount"))
            Item.RawMICR = CStr(ds.Tables(0).Rows(0)("RawMICR"))
            Item.Memo = CStr(ds.Tables(0).Rows(0)("Memo"))

            ' The six image columns are loaded in full, so a later Update writes the same bytes
            ' back.
            Item.binPicArray = CType(ds.Tables(0).Rows(0)("CheckImageS1"), Byte())
            Item.binPicArray2 = CType(ds.Tables(0).Rows(0)("CheckImageS2"), Byte())

            Item.binBadPicArray = CType(ds.Tables(0).Rows(0)("BadCheckImageS1"), Byte())
            Item.binBadPicArray2 = CType(ds.Tables(0).Rows(0)("BadCheckImageS2"), Byte())

            Item.binAddImageArray = CType(ds.Tables(0).Rows(0)("AddImage1"), Byte())
            Item.binAddImageArray2 = CType(ds.Tables(0).Rows(0)("AddImage2"), Byte())

            Item.LocationID = CStr(ds.Tables(0).Rows(0)("LocationID"))
            Item.strCheckType = CStr(ds.Tables(0).Rows(0)("CheckType"))
            Item.CheckImageS1Path = CStr(ds.Tables(0).Rows(0)("CheckImageS1Path"))
            Item.CheckImageS2Path = CStr(ds.Tables(0).Rows(0)("CheckImageS2Path"))
            Item.BadCheckImageS1Path = CStr(ds.Tables(0).Rows(0)("BadCheckImageS1Path"))
            Item.BadCheckImageS2Path = CStr(ds.Tables(0).Rows(0)("BadCheckImageS2Path"))
            Item.AdditionalImage1Path = CStr(ds.Tables(0).Rows(0)("AddImage1Path"))
            Item.AdditionalImage2Path = CStr(ds.Tables(0).Rows(0)("AddImage2Path"))
            Item.CheckDate = CDate(ds.Tables(0).Rows(0)("CheckDate"))

            Return Item
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' This works like GetCheck but selects an explicit column list that leaves out the six image
    ''' columns, which avoids loading their data.
    ''' </summary>
    Public Function GetCheckNoImages(ByVal UID As String) As Check
        Try
            Dim Item As New Check(data)

            Dim strFields As String
            ' Checks.DummyMode is selected here but not copied onto Item.
            strFields = "Checks.CheckID,Checks.TransID,CheckNo,Checks.TransDate,TransAmount,TransFee,TotalAmount,RawMICR,Memo,Checks.DummyMode,FeeExpected,FeeCharged,Checks.LocationID,CheckType,CheckDate,CheckImageS1Path,CheckImageS2Path,BadCheckImageS1Path,BadCheckImageS2Path,AddImage1Path,AddImage2Path"

            Dim strSQL As String
            strSQL = "SELECT TOP 1 " & strFields & " FROM Checks WHERE Checks.CheckID = '" & rq(UID) & "'"

            Dim ds As DataSet
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            ' The key and TransID handling match GetCheck, including the extra TransactionNo
            ' query.
            Item.strUID = CStr(ds.Tables(0).Rows(0)("CheckID"))
            If Not IsDBNull(ds.Tables(0).Rows(0)("TransID")) Then
                Item.TransID = CStr(ds.Tables(0).Rows(0)("TransID"))
                Item.TransactionNo = CStr(Me.GetTransactionNo(CStr(ds.Tables(0).Rows(0)("TransID"))))
            End If
            Item.CheckNo = CStr(ds.Tables(0).Rows(0)("CheckNo"))
            Item.TransDate = CStr(ds.Tables(0).Rows(0)("TransDate"))
            Item.TransAmount = CStr(ds.Tables(0).Rows(0)("TransAmount"))

            Item.FeeExpected = CStr(ds.Tables(0).Rows(0)("FeeExpected"))
            Item.FeeCharged = CStr(ds.Tables(0).Rows(0)("FeeCharged"))

            Item.TransFee = CStr(ds.Tables(0).Rows(0)("TransFee"))
            Item.TotalAmount = CStr(ds.Tables(0).Rows(0)("TotalAmount"))
            Item.RawMICR = CStr(ds.Tables(0).Rows(0)("RawMICR"))
            Item.Memo = CStr(ds.Tables(0).Rows(0)("Memo"))
            Item.LocationID = CStr(ds.Tables(0).Rows(0)("LocationID"))
            Item.strCheckType = CStr(ds.Tables(0).Rows(0)("CheckType"))
            Item.CheckDate = CDate(ds.Tables(0).Rows(0)("CheckDate"))
            Item.CheckImageS1Path = CStr(ds.Tables(0).Rows(0)("CheckImageS1Path"))
            Item.CheckImageS2Path = CStr(ds.Tables(0).Rows(0)("CheckImageS2Path"))
            Item.BadCheckImageS1Path = CStr(ds.Tables(0).Rows(0)("BadCheckImageS1Path"))
            Item.BadCheckImageS2Path = CStr(ds.Tables(0).Rows(0)("BadCheckImageS2Path"))
            Item.AdditionalImage1Path = CStr(ds.Tables(0).Rows(0)("AddImage1Path"))
            Item.AdditionalImage2Path = CStr(ds.Tables(0).Rows(0)("AddImage2Path"))
            ' The image arrays are left empty, not Nothing, so Update keeps the stored images.
            Item.binPicArray = New Byte() {}
            Item.binPicArray2 = New Byte() {}
            Item.binBadPicArray = New Byte() {}
            Item.binBadPicArray2 = New Byte() {}
            Item.binAddImageArray = New Byte() {}
            Item.binAddImageArray2 = New Byte() {}

            Return Item

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' The row deleted is keyed by the argument's UID, not this instance's. This instance supplies
    ''' only the data helper.
    ''' </summary>
    Public Sub Delete(ByVal Check As Check)
        Try
            Dim strSQL As String
            Dim blnOK As Boolean

            strSQL = "DELETE FROM Checks WHERE CheckID = '" & rq(Check.UID) & "'"

            blnOK = data.ExecuteNonQuery(data.GetConnectionString, strSQL)
            If Not blnOK Then
                Throw data.LastDataError.GetException
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This moves the Transactions rows whose CheckID equals this check's UID to CustomerID. If no
    ''' such row exists it does nothing. Unlike the other methods it has no Try block, but errors
    ''' still propagate.
    ''' </summary>
    Public Sub TransferCheckTo(ByVal CustomerID As String)
        Dim ds As New DataSet
        Dim strSQL As String
        ' This lookup only checks existence. None of its rows are read.
        strSQL = "SELECT * FROM Transactions WHERE CheckID = '" & rq(Me.UID) & "'"
        ds = data.ExecuteDataset(data.GetConnectionString, strSQL)


        If ds.Tables(0).Rows.Count > 0 Then
            Dim blnOK As Boolean
            blnOK = data.ExecuteNonQuery(data.GetConnectionString, "UPDATE Transactions SET CustomerID = '" & rq(CustomerID) & "' WHERE CheckID = '" & rq(Me.UID) & "'")

            If Not blnOK Then
                Throw data.LastDataError.GetException
            End If
        End If
    End Sub

    ''' <summary>
    ''' This returns the TransactionNo of the first Transactions row with the given TransID. It
    ''' returns 0 when no row is found, and CLng throws if the column is NULL.
    ''' </summary>
    Private Function GetTransactionNo(ByVal TransID As String) As Long
        Try
            Dim strSQL As String
            strSQL = "SELECT TOP 1 TransactionNo FROM Transactions WHERE TransID = '" & rq(TransID) & "'"

            Dim ds As DataSet
            ds = data.ExecuteDataset(data.GetConnectionString, strSQL)

            If ds.Tables(0).Rows.Count = 0 Then
                Return 0
            End If

            Return CLng(ds.Tables(0).Rows(0)("TransactionNo"))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Every Check must be built with a helper, because no parameterless constructor is declared.
    ''' The retrieval methods pass their own helper here.
    ''' </summary>
    Public Sub New(ByVal DataObject As PeldaLin.PeldaLinHelper)
        data = DataObject
    End Sub

End Class
