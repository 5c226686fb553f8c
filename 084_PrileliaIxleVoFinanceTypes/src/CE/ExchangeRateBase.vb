' Holds a plain currency code and description class, and a master-record DTO whose item list holds
' exchange rates.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace CE

    ''' <summary>
    ''' Plain code and description pair, with no serialization attributes or behaviour.
    ''' </summary>
    Public Class CurrencyCodeDTO

        Private _CurrencyCode As String

        Public Property CurrencyCode() As String
            Get
                Return _CurrencyCode
            End Get
            Set(ByVal Value As String)
                _CurrencyCode = Value
            End Set
        End Property

        Private _Description As String

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

    End Class
End Namespace

Namespace CE

    ''' <summary>
    ''' DataContract with no namespace, so the serializer uses a namespace derived from the CLR
    ''' namespace.
    ''' </summary>
    <DataContract()> _
    Public Class ExchangeRateBaseDTO
        Inherits MasterRecordBaseDTO(Of ExchangeRateDTO, ExchangeRateDTOList)

        ''' <summary>
        ''' Wraps the given items in a new ExchangeRateDTOList, stores it as the internal child
        ''' list, and then lets the base class set the parent of each item.
        ''' </summary>
        Public Overrides Sub SetItems(ByVal value As System.Collections.Generic.IList(Of ExchangeRateDTO))
            InternalChildList = New ExchangeRateDTOList(value)
            MyBase.SetItemsParent(value)
        End Sub
    End Class

End Namespace
