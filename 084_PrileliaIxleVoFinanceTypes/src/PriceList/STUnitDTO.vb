' A serializable unit record in which every field, including the decimal places, is held as text.
Imports System.Runtime.Serialization

Namespace PriceList
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class STUnitDTO
    <DataMember()>
    Public Property UnitCode() As String

    <DataMember()>
    Public Property Description() As String

    <DataMember()>
    Public Property LongDescription() As String

    ''' <summary>
    ''' Kept as a string, so callers must parse it before using it as a number.
    ''' </summary>
    <DataMember()>
    Public Property DecimalPlace() As String

    <DataMember()>
    Public Property Spare() As String

End Class
End Namespace
