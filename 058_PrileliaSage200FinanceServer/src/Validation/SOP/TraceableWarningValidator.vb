Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.SOP
Imports Sage.Accounting.Exceptions

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
''' <summary>
''' Validates a sales order by posting it. An Ex20581Exception is accepted when the
''' AllocationException warning may be ignored. Any other exception from Post is not caught here.
''' </summary>
Public Class TraceableWarningValidator
    Inherits DTOWarningValidator(Of SalesOrderDTOBase)

    Protected Overrides Function InternalValidate(ByVal objectToValidate As SalesOrderDTOBase) As Boolean

        ' SageObject must already hold an SOPOrderReturn, or this cast throws.
        Dim order As SOPOrderReturn = DirectCast(objectToValidate.SageObject, SOPOrderReturn)

        Try
            'Try to Post the SOP Order. If it Fails the TraceableAllocation Ex20581Exception exception will be thrown.
            order.Post()
            Return True
        Catch ex As Ex20581Exception
            'If the error is not an TraceableAllocation we do not want to validate with warning.
            If Not IgnoreWarning(objectToValidate, "AllocationException") Then
                'The order has failed for a reason that is not Traceability related.
                Return False
            End If

            'The order failed with an Ex20581Exception so we must add it as an allowable warning.
            For Each line As SOPOrderReturnLine In order.Lines
                ' Only standard lines are registered, because the DirectCast below requires an
                ' SOPStandardItemLine.
                If line.LineType = Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard Then
                    Sage.Accounting.Application.AllowableWarnings.Add(DirectCast(line, SOPStandardItemLine).TraceableAllocationAdjustment, GetType(Ex20581Exception))
                End If
            Next
            ' The order is not posted again here.
            Return True
        End Try

    End Function
End Class
End Namespace
