' Validators and validator groups for a purchase-order receipt batch. A shared abstract base puts
' the batch SourceID into the message parameters. The concrete validators fill in defaults, check
' that the supplier exists through a supplier DAO, and check that every receipt shares one
' supplier. Two groups collect them in a fixed order: the first holds the supplier-exists check
' and then the defaults, and the second holds only the consistency check. Collaborators such as
' TodaysDate, PLSupplierDAO and the validator properties are plain settable properties, and the
' code dereferences them without a Nothing check.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.PL

Namespace Validation.Batch

    Public MustInherit Class ReceiptBatchValidator
        Inherits SEDTOValidatorBase(Of POReceiptBatchDTO)

        ''' <summary>
        ''' Calls the base first and then replaces MessageParameters with a one-item list. The item
        ''' is the SourceID text, or a fixed placeholder when SourceID is Nothing.
        ''' </summary>
        Protected Overrides Sub SetMessageParameters(objectToValidate As POReceiptBatchDTO)
            MyBase.SetMessageParameters(objectToValidate)

            'Set the main BatchNumber
            With objectToValidate
                If .SourceID IsNot Nothing Then
                    MessageParameters = {.SourceID.ToString}.ToList
                Else
                    MessageParameters = {"No source ID found"}.ToList
                End If
            End With
        End Sub


    End Class

    Public Class SetBatchDefaults
        Inherits ReceiptBatchValidator

        Public Property TodaysDate As ITodaysDate

        ''' <summary>
        ''' Fills the batch in place rather than checking it, so it always returns True.
        ''' </summary>
        Protected Overrides Function InternalValidate(poReceiptBatchDTO As POReceiptBatchDTO) As Boolean
            With poReceiptBatchDTO
                ' An existing ReceiptDate is kept, but CreationDate is overwritten with the
                ' current date-time on every run.
                If Not .ReceiptDate.HasValue Then
                    .ReceiptDate = TodaysDate.FullDate
                End If

                .CreationDate = TodaysDate.FullDateTime

                ' A blank Username falls back to the INTUSER configuration value.
                If APIUtils.IsBlank(.Username) Then
                    .Username = SageConfig.GetString("INTUSER")
                End If
            End With

            Return True
        End Function
    End Class


    Public Class SupplierExists
        Inherits ReceiptBatchValidator


        ''' <summary>
        ''' Overridden to True; what a critical failure does is decided by the base type.
        ''' </summary>
        Public Overrides ReadOnly Property IsCritical As Boolean = True


        Public Property PLSupplierDAO As ISupplierDAO

        Protected Overrides Function InternalValidate(poReceiptBatchDTO As POReceiptBatchDTO) As Boolean
            Dim result As Boolean = True

            ' A blank or whitespace supplier code skips the lookup and passes. Only a lookup that
            ' returns Nothing fails, and its message carries the supplier code.
            If Not String.IsNullOrWhiteSpace(poReceiptBatchDTO.Supplier) Then
                Dim supplier = PLSupplierDAO.GetData(poReceiptBatchDTO.Supplier)
                If supplier Is Nothing Then
                    AddMessage("poreceiptsInvalidSupplier", poReceiptBatchDTO.Supplier)
                    result = False
                End If
            End If

            Return result
        End Function

    End Class

    Public Class ConsistentSupplier
        Inherits ReceiptBatchValidator



        ''' <summary>
        ''' The supplier is taken from the first order line found on a receipt, and every receipt's order
        ''' header must match it. Receipts with no PODetail or POOrderDTO are skipped. If the first
        ''' supplier is Nothing, the batch passes. The first mismatch stops the check with a single
        ''' message.
        ''' </summary>
        Protected Overrides Function InternalValidate(poReceiptBatchDTO As POReceiptBatchDTO) As Boolean
            Dim supplier = poReceiptBatchDTO.POReceiptDTOList.FirstOrDefault(Function(r) r.PODetail IsNot Nothing)?.PODetail.Supplier
            If supplier IsNot Nothing Then
                For Each rcpt In poReceiptBatchDTO.POReceiptDTOList
                    If rcpt.PODetail IsNot Nothing AndAlso rcpt.PODetail.POOrderDTO IsNot Nothing Then
                        If Not rcpt.PODetail.POOrderDTO.Supplier = supplier Then
                            ' The message parameter is the literal property path, not the supplier
                            ' value.
                            AddMessage("poreceiptsInconsistentSupplier", "POReceiptBatchDTO.Supplier")

                            Return False
                        End If
                    End If
                Next
            End If

            Return True
        End Function

    End Class

    Public Class POReceiptBatchValidatorGroup
        Inherits DTOValidatorGroup
        Public Property SupplierExistsValidator As IDTOValidator

        Public Property SetBatchDefaults As IDTOValidator

        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                ' The list order puts the supplier check before the defaults. An unset property
                ' puts Nothing into the list.
                Return {SupplierExistsValidator, SetBatchDefaults}.ToList
            End Get
        End Property


    End Class

    Public Class POReceiptAfterBatchValidatorGroup
        Inherits DTOValidatorGroup
        Public Property ConsistentSupplierValidator As IDTOValidator


        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                Return {ConsistentSupplierValidator}.ToList
            End Get
        End Property
    End Class

End Namespace
