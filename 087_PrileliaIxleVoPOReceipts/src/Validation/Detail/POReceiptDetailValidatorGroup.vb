' Sets up validation for the detail lines under a PO receipt. Each detail rule derives from the
' abstract base and gets message parameters from the detail and its parent receipt. The group
' exposes three injected validators and returns them in a fixed order.
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation.Detail

    Public MustInherit Class POReceiptDetailValidator
        Inherits SEDTOValidatorBase(Of POReceiptDetailDTO)

        Protected Overrides Sub SetMessageParameters(ByVal objectToValidate As POReceiptDetailDTO)
            MyBase.SetMessageParameters(objectToValidate)
            With objectToValidate
                ' Replaces the base class's parameters with: the source ID (or fallback text when
                ' it is Nothing), then the parent receipt's PO number and line number.
                ' POReceiptDTO must therefore be set on every detail.
                MessageParameters = New List(Of String) From {If(.SourceID Is Nothing, "No source ID given", .SourceID.ToString), .POReceiptDTO.PONumber, .POReceiptDTO.POLineNumber.ToString}
            End With
        End Sub

    End Class

    Public Class POReceiptDetailValidatorGroup
        Inherits DTOValidatorGroup

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' Assigning to the property name sets the getter's result. The list is rebuilt on
                ' each read from the current property values, always in the order passed, received
                ' quantity, then bin.
                Validators = {PassedValidator, ReceivedQtyValidator, DetailBinValidator}.ToList
            End Get
        End Property

        Public Property PassedValidator As IDTOValidator
        Public Property ReceivedQtyValidator As IDTOValidator
        Public Property DetailBinValidator As IDTOValidator

    End Class

End Namespace
