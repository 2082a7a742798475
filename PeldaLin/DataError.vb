''' <summary>
''' The last failure of a PeldaLinHelper call: the exception, or a message when there was none.
''' </summary>
Public Class DataError
    Private oException As Exception

    Public Sub New(ByVal ex As Exception)
        oException = ex
    End Sub

    Public Sub New(ByVal Message As String)
        oException = New Exception(Message)
    End Sub

    Public Function GetException() As Exception
        Return oException
    End Function
End Class
