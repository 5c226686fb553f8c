' Carries one currency exchange rate record as a serializable master record. Base, Year, Code and
' Type are marked as key fields, and SpotDate, Period and ExchangeRate carry the rate's details.
' Each DTOField attribute gives a label and, where one is passed, a field length. Equals lets two
' rate records be matched by value.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace CE
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")>
    <DTOType("CERate")>
    Public Class CERateDTO
        Inherits MasterRecordDTO

        <DataMember()>
        <DTOField("Reference Currency", 3, SpecialProperties.Key)>
        Public Property [Base]() As string

        <DataMember()>
        <DTOField("Currency Year", 2, SpecialProperties.Key)>
        Public Property [Year]() As string

        <DataMember()>
        <DTOField("Currency Code", 3, SpecialProperties.Key)>
        Public Property Code As String

        <DataMember()>
        <DTOField("Currency Type", 2, SpecialProperties.Key)>
        Public Property [Type] As String

        <DataMember()>
        <DTOField("Spot Date")>
        Public Property SpotDate As Date?

        <DataMember()>
        <DTOField("Period", 2)>
        Public Property Period As String

        <DataMember()>
        <DTOField("Exchange Rate")>
        Public Property ExchangeRate As Double?


        ''' <summary>
        ''' Returns False for Nothing or for any object that is not a CERateDTO, and otherwise
        ''' requires all seven properties to agree. The string checks use the VB &lt;&gt; operator,
        ''' under which a Nothing string and an empty string count as equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim rate = TryCast(obj, CERateDTO)

            If rate Is Nothing Then Return False
            With rate
                If .[Base] <> [Base] Then Return False
                If .Code <> Code Then Return False
                If .Year <> Year Then Return False
                If .Period <> Period Then Return False
                ' Nullable.Equals makes a SpotDate or ExchangeRate missing on one side only fail the
                ' match.
                If Not Nullable.Equals(.SpotDate, SpotDate) Then Return False
                If .[Type] <> [Type] Then Return False
                If Not Nullable.Equals(.ExchangeRate, ExchangeRate) Then Return False
            End With
            Return True
        End Function

        Public Overrides ReadOnly Property Key() As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class
End Namespace
