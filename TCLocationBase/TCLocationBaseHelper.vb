''' <summary>
''' Base class of both Location classes: the store's identity, address and service settings.
''' </summary>
<Serializable()> _
Public Class TCLocationBaseHelper
    Public Property UID As String = ""
    Public Property StoreNumber As String = ""
    Public Property CompanyName As String = ""
    Public Property Address1 As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    Public Property Owner1 As String = ""
    Public Property Owner2 As String = ""
    Public Property Email As String = ""
    Public Property ServiceURL As String = ""
    Public Property ServiceUserName As String = ""
    Public Property ServicePassword As String = ""
    Public Property Phone As New PhoneHelper
    Public Property Fax As New PhoneHelper

    ''' <summary>
    ''' A phone number of the location.
    ''' </summary>
    <Serializable()> _
    Public Class PhoneHelper
        Public Property PhoneNumber As String = ""
    End Class
End Class
