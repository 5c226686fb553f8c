' Concrete aged-debtors header that fills the base class's generic parameters with AgedDebtorsDTO
' rows held in an AgedDebtorsList.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

Namespace SL.Debtors

    Public Class AgedDebtorsBaseDTO
        Inherits AgedCreditorsDebtorsMainBaseDTO(Of AgedDebtorsDTO, Prilelia.IxleVo.Finance.Types.PL.Creditors.AgedDebtorsList)

        Private _agedDebtorsList As Prilelia.IxleVo.Finance.Types.PL.Creditors.AgedDebtorsList

        'Class constructor
        Public Sub New()
            MyBase.New()
        End Sub

        'Public list of AgedDebtorsDTO
        <DTOField("AgedDebtorsList", SpecialProperties.ChildrenList)> _
        Public Overrides ReadOnly Property AgedItemList() As Prilelia.IxleVo.Finance.Types.PL.Creditors.AgedDebtorsList
            Get
                ' The list is created on first read with Me passed in, then cached. Every later
                ' call, including reads through Children, returns that same instance.
                If _agedDebtorsList Is Nothing Then
                    _agedDebtorsList = New Prilelia.IxleVo.Finance.Types.PL.Creditors.AgedDebtorsList(Me)
                End If
                Return _agedDebtorsList
            End Get
        End Property

    End Class

End Namespace
