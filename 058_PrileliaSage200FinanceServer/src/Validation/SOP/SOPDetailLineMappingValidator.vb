' Removes the lines flagged as deleted in a sales order DTO from the matching live Sage order,
' then recalculates and saves it. Each flagged line number is first checked against the order, and
' if any line is out of range or not deletable the call throws before anything is removed. During
' deletion a line is retried after certain Sage warnings are registered as allowable, skipped on
' other Sage accounting exceptions, and any other exception is rethrown. The remaining classes
' only bind the generic detail line mapping validator to the sales order, invoice, return and
' quotation item DTO types.
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Validation.Order

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class SOPDeleteLineValidator
        Inherits Global.Prilelia.Sage200.Server.Validation.DTOWarningValidator(Of SalesOrderDTOBase)

#Region "Properties"
        ''' <summary>
        ''' Builds a new data access object on every access; it is overridable so a subclass can
        ''' supply another.
        ''' </summary>
        Public Overridable ReadOnly Property SalesOrderSDAO As SalesOrderSDAOBase
            Get
                Return New SalesOrderSDAO
            End Get
        End Property
        ''' <summary>
        ''' Looks the order up by the DTO's DocumentNo each time it is read, which is why
        ''' InternalValidate reads it once and keeps the result in a local.
        ''' </summary>
        Default Public Overridable ReadOnly Property GetSageObject(dto As SalesOrderDTOBase) As Sage.Accounting.SOP.SOPOrderReturn
            Get
                Return SalesOrderSDAO.FindSalesOrder(dto.DocumentNo)
            End Get
        End Property
#End Region
        Protected Overrides Function InternalValidate(objectToValidate As SalesOrderDTOBase) As Boolean
            Dim sopOrderReturn = GetSageObject(objectToValidate)

            Dim linesToDelete As New List(Of Integer)

            ' A missing order is raised as an exception rather than reported as a validation
            ' message.
            If sopOrderReturn Is Nothing Then
                Throw New Exception("Invalid document number or order is not live.")
            End If

            For Each line As SalesOrderItemDTO In objectToValidate.Children
                If line.IsDeleted Then
                    linesToDelete.Add(line.LineNumber)
                End If
            Next

            ' Messages for every undeletable line are gathered here, so they are reported together
            ' and no line is removed when any of them fails.
            Dim stringBuilder = New Text.StringBuilder()
            Dim linesToActuallyDelete As New List(Of Sage.Accounting.SOP.SOPOrderReturnLine)
            For Each lineNumber In linesToDelete
                ' Line numbers are one-based: for an order with three lines, LineNumber 3 maps to
                ' Lines(2), while LineNumber 4 throws here.
                If lineNumber > sopOrderReturn.Lines.Count Then
                    Throw New Exception($"Line number '{lineNumber}' does not exist in the order.")
                End If
                Dim sopOrderReturnLine = sopOrderReturn.Lines(lineNumber - 1)
                If Not sopOrderReturnLine.IsLineDeletable Then
                    stringBuilder.Append($"Cannot delete Line number:{lineNumber} Item Description:{sopOrderReturnLine.ItemDescription}.")
                Else
                    linesToActuallyDelete.Add(sopOrderReturnLine)
                End If
            Next

            If Not String.IsNullOrWhiteSpace(stringBuilder.ToString()) Then
                Throw New Exception(stringBuilder.ToString())
            End If

            For Each line In linesToActuallyDelete
' Retry point: a handler that registers a warning as allowable jumps back here to call RemoveLine
' again on the same line, and Continue For moves on once the call succeeds or the exception is one
' that is skipped.
deleteLine:
                Try
                    line.RemoveLine(True)
                    Continue For
                Catch ex26 As Sage.Accounting.Exceptions.Ex20471Exception
                    Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Sage.Accounting.Exceptions.Ex20471Exception))
                    GoTo deleteLine

                Catch ex24 As Sage.Accounting.Exceptions.Ex21350Exception
                    Sage.Accounting.Application.AllowableWarnings.Add(line.SOPOrderReturn, GetType(Sage.Accounting.Exceptions.Ex21350Exception))
                    GoTo deleteLine

                Catch ex25 As Sage.Accounting.Exceptions.Ex21369Exception
                    Sage.Accounting.Application.AllowableWarnings.Add(line.SOPOrderReturn, GetType(Sage.Accounting.Exceptions.Ex21369Exception))
                    GoTo deleteLine

                Catch ex8 As Sage.Accounting.Exceptions.LineHasAllocatedStockException
                    Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Sage.Accounting.Exceptions.LineHasAllocatedStockException))
                    GoTo deleteLine

                Catch ex5 As Sage.Accounting.Exceptions.LineHasBeenFullyDespatchedException
                    Continue For
                Catch ex5 As Sage.Accounting.Exceptions.LineHasBeenPartiallyDespatchedException
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.LineHasBeenFullyReceivedException
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.LineHasBeenPartiallyReceivedException
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20284Exception
                    Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Sage.Accounting.Exceptions.Ex20284Exception))
                    ' This second call sits inside the Catch block, so any exception it raises is
                    ' not handled by this Try and leaves the method.
                    line.RemoveLine(True)
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20337Exception
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20293Exception
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20380Exception
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20470Exception
                    Continue For
                Catch ex As Sage.Accounting.Exceptions.Ex20469Exception
                    Continue For

                Catch ex2 As Sage.Accounting.Exceptions.Ex20499Exception
                    Continue For
                Catch ex3 As Sage.Accounting.Exceptions.Ex20242Exception
                    Continue For
                Catch ex37 As Sage.Accounting.Exceptions.SageAccountingException
                    Continue For
                Catch ex23 As Exception
                    Throw
                End Try
            Next

            ' Totals are recalculated once after all removals and then saved with Update; the
            ' method either returns True or throws, and never adds a message.
            sopOrderReturn.CalculateValues()
            sopOrderReturn.Update()

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Empty subclass that only fixes the item type; all behaviour comes from the base validator.
    ''' </summary>
    Public Class SOPDetailLineMappingValidator
        Inherits DetailLineMappingValidator(Of SalesOrderItemDTO)
    End Class

    Public Class InvoiceDetailLineMappingValidator
        Inherits DetailLineMappingValidator(Of InvoiceItemDTO)
    End Class

    Public Class ReturnDetailLineMappingValidator
        Inherits DetailLineMappingValidator(Of ReturnItemDTO)
    End Class

    Public Class QuotationDetailLineMappingValidator
        Inherits DetailLineMappingValidator(Of QuotationItemDTO)
    End Class
End Namespace
