Imports System.Runtime.Serialization

Namespace GL

    ''' <summary>
    ''' One nominal code line in a short code split. Percentage is held as a Double, but its source
    ''' column is a whole-number smallint.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NLShortCodeDetailDTO
        Inherits GLDetailsDTO

        ''' <summary>
        ''' AppointedValue( GL_AL.APPOINTED_VALUE ) 
        ''' </summary> 
        ''' <remarks>GL_AL.APPOINTED_VALUE ( decimal(12,2) NULL)</remarks>
        <DataMember()>
        Public Property AppointedValue As Nullable(Of Double)

        ''' <summary>
        ''' Percentage( GL_S_DETAIL.PERCENTAGE)
        ''' </summary>
        ''' <remarks>  GL_S_DETAIL.PERCENTAGE (smallint NULL )</remarks>
        <DataMember()>
        Public Property Percentage As Double

    End Class
End Namespace
