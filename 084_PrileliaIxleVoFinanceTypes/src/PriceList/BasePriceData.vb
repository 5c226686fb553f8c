' Holds the price fields shared by each price-list detail row: validity dates, current and new
' price, VAT flag, unit, and standard price and cost. Only members marked DataMember go through
' the data contract serializer, so StartDate, EndDate, OriginalLineNumber, UnitCodeGroup,
' UnitQtyPerPrice and StandardCost stay local to the process that sets them.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base

Namespace PriceList
<DataContract()>
Public Class BasePriceData
    Inherits BusinessDTO


    <Attributes.DTOField("Start Date")>
    Public Property StartDate As Date?

    <Attributes.DTOField("End Date")>
    Public Property EndDate As Date?

    <DataMember()>
    <Attributes.DTOField("Price", 10)>
    Public Property Price As Double?

    <DataMember()>
    <Attributes.DTOField("New Price", 10)>
    Public Property NewPrice As Double?

    ''' <summary>
    ''' The whole caption, including its trailing space and the one-character width, is passed to
    ''' DTOField unchanged.
    ''' </summary>
    <DataMember()>
    <Attributes.DTOField("Include VAT(Y/N)? ", 1)>
    Public Property VAT As Boolean?

    <DataMember()>
    <Attributes.DTOField("Unit", 6)>
    Public Property Unit As String

    Public Property OriginalLineNumber As Long?

    Public Property UnitCodeGroup As String

    Public Property UnitQtyPerPrice As Double?

    <DataMember()>
    <Attributes.DTOField("Standard Price")>
    Public Property StandardPrice As Double?

    Public Property StandardCost As Double?


End Class
End Namespace
