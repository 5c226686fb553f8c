' Tiered validator group for invoice data: AddValidators maps the batch, invoice and detail types
' to groups registered as before-children validators, and the batch and invoice types to groups
' registered as after-children validators. The five groups come in through properties and must be
' set before AddValidators runs, because it reads them at that moment. When each group runs
' relative to child objects is decided by the base tiered class.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.API.Common.Validation

Namespace Validation
    Public Class SLInvoiceValidatorsList
        Inherits TieredDTOValidatorGroup(Of SLInvoiceBaseDTO)
#Region " Constructors "

        ''' <summary>
        '''     Add the system validators for this DTO group
        ''' </summary>
        Protected Overloads Overrides Sub AddValidators()
            ' Each property is read when this line runs, so a group assigned later does not
            ' replace the one registered here.
            Me.BeforeChildrenValidators.Add(GetType(SLInvoiceBatchDTO), Me.SLInvoiceBatchValidatorsGroup)
            Me.BeforeChildrenValidators.Add(GetType(SLInvoiceDTO), Me.SLInvoiceValidatorGroup)
            Me.BeforeChildrenValidators.Add(GetType(SLInvoiceDetailDTO), Me.SLInvoiceDetailValidatorGroup)

            ' The detail type gets no after-children group; only batch and invoice types do.
            Me.AfterChildrenValidators.Add(GetType(SLInvoiceBatchDTO), Me.SLInvoicePostItemsValidatorsGroup)
            Me.AfterChildrenValidators.Add(GetType(SLInvoiceDTO), Me.SLInvoicePostDetailsValidatorsGroup)
        End Sub

#End Region

#Region " Validators "

        ''' <summary>
        ''' Registered for the batch type ahead of its children.
        ''' </summary>
        Private _SLInvoiceBatchValidatorsGroup As IDTOValidatorGroup
        Property SLInvoiceBatchValidatorsGroup() As IDTOValidatorGroup
            Get
                Return _SLInvoiceBatchValidatorsGroup
            End Get
            Set(ByVal value As IDTOValidatorGroup)
                _SLInvoiceBatchValidatorsGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Registered for the invoice type ahead of its children.
        ''' </summary>
        Private _SLInvoiceValidatorGroup As IDTOValidatorGroup
        Property SLInvoiceValidatorGroup() As IDTOValidatorGroup
            Get
                Return _SLInvoiceValidatorGroup
            End Get
            Set(ByVal value As IDTOValidatorGroup)
                _SLInvoiceValidatorGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Registered for the detail type, the only tier for details.
        ''' </summary>
        Private _SLInvoiceDetailValidatorGroup As IDTOValidatorGroup
        Property SLInvoiceDetailValidatorGroup() As IDTOValidatorGroup
            Get
                Return _SLInvoiceDetailValidatorGroup
            End Get
            Set(ByVal value As IDTOValidatorGroup)
                _SLInvoiceDetailValidatorGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Registered for the batch type after its children.
        ''' </summary>
        Private _SLInvoicePostItemsValidatorsGroup As IDTOValidatorGroup
        Property SLInvoicePostItemsValidatorsGroup() As IDTOValidatorGroup
            Get
                Return _SLInvoicePostItemsValidatorsGroup
            End Get
            Set(ByVal value As IDTOValidatorGroup)
                _SLInvoicePostItemsValidatorsGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Registered for the invoice type after its children.
        ''' </summary>
        Private _SLInvoicePostDetailsValidatorsGroup As IDTOValidatorGroup
        Property SLInvoicePostDetailsValidatorsGroup() As IDTOValidatorGroup
            Get
                Return _SLInvoicePostDetailsValidatorsGroup
            End Get
            Set(ByVal value As IDTOValidatorGroup)
                _SLInvoicePostDetailsValidatorsGroup = value
            End Set
        End Property

#End Region
    End Class
End Namespace
