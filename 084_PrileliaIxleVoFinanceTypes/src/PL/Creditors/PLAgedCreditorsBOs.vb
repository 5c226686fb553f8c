' Defines the aged-creditor data types: a base DTO that owns its list of aged creditor rows, the
' list collection bound to that parent, and the row DTO that carries two nullable amounts. The
' base DTO creates its list on demand, and each list records its owning DTO through SetParent.
' AgedDebtorsList binds itself to an aged debtor base DTO in the same way.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports System

Namespace PL.Creditors

Public Class AgedCreditorsBaseDTO
    Inherits SL.Debtors.AgedCreditorsDebtorsMainBaseDTO(Of AgedCreditorsDTO, AgedCreditorsList)

    <DTOFieldAttribute("AgedCreditorsList", SpecialProperties.InitialiseAllowNewItems)> _
    Public Overrides ReadOnly Property AgedItemList() As AgedCreditorsList
        Get

            ' The list is created on first read with this DTO as its parent. Callers never get
            ' Nothing, and later reads return the same instance.
            If _agedCreditorsList Is Nothing Then
                _agedCreditorsList = New AgedCreditorsList(Me)
            End If

            Return _agedCreditorsList

        End Get
    End Property

    Private _agedCreditorsList As AgedCreditorsList
End Class


<CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public Class AgedCreditorsList
    Inherits BusinessListBase(Of AgedCreditorsDTO)

    Public Sub New(ByVal parent As AgedCreditorsBaseDTO)
        Me.SetParent(parent)
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves no parent set.
    ''' </summary>
    Protected Sub New()
        'Default Constructor
    End Sub


End Class

Public Class AgedCreditorsDTO
    Inherits Data.BaseCreditorsDebtorsDTO

    ''' <summary>
    ''' Both amounts are plain field-backed overrides. Nothing means no value was supplied, which is
    ''' different from zero.
    ''' </summary>
    <DataMember(), DTOFieldAttribute("Past Amount")> _
    Public Overrides Property PastOrFutureAmount() As Double?


        Get
            Return _PastOrFutureAmount
        End Get
        Set(ByVal value As Double?)
            _PastOrFutureAmount = value
        End Set
    End Property
    Private _PastOrFutureAmount As Double?

    <DataMember(), DTOFieldAttribute("Later Amount")> _
    Public Overrides Property LaterOrOlderAmount() As Double?

        Get
            Return _LaterOrOlderAmount
        End Get
        Set(ByVal value As Double?)
            _LaterOrOlderAmount = value
        End Set
    End Property
    Private _LaterOrOlderAmount As Double?

End Class

<CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public Class AgedDebtorsList
    Inherits BusinessListBase(Of SL.Debtors.AgedDebtorsDTO)

    ''' <summary>
    ''' Uses the same parent-binding pattern as AgedCreditorsList, but for debtor rows.
    ''' </summary>
    Public Sub New(ByVal parent As SL.Debtors.AgedDebtorsBaseDTO)
        Me.SetParent(parent)
    End Sub

    Protected Sub New()
        'Default Constructor
    End Sub
End Class

End Namespace
