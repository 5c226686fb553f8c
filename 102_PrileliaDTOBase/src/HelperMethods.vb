' Converts objects to and from UTF-8 JSON bytes with Json.NET. A null input on either side returns
' Nothing and is not serialized.
Imports Newtonsoft.Json
Imports System.Text

Public Class HelperMethods

    Public Shared Function SerializeToByteArrayUsingNewtonSoftWithUTF8(ByVal obj As Object) As Byte()

        If obj Is Nothing Then Return Nothing
        Return Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(obj))

    End Function

    ''' <summary>
    ''' T is constrained to a class so that Nothing can be returned for a null array.
    ''' </summary>
    Public Shared Function DeserializeUsingNewtonSoftWithUTF8(Of T As Class) _
        (ByVal byteArray As Byte()) As T


        If byteArray Is Nothing Then Return Nothing
        Return JsonConvert.DeserializeObject(Of T)(Encoding.UTF8.GetString(byteArray))

    End Function

End Class
