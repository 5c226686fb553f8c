Public Class PriceListDTO
    ''' <summary>
    ''' Applies only to XmlSerializer: a Nothing value is left out rather than written as nil.
    ''' </summary>
    <Prilelia.DTO.Base.Attributes.DTOField("PriceList", 3)>
    <System.Xml.Serialization.XmlElement(IsNullable:=False)>
    Public Property PriceList() As String

    ''' <summary>
    ''' GBP/USD
    ''' </summary>
    Public Property CurrencyCode() As String

    ''' <summary>
    ''' For admin purpose
    ''' </summary>
    Public Property Description() As String

End Class
