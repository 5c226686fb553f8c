' Provides the confirmation steps for a sales order, quotation or return whose DTO wraps the Sage
' document. These are a credit-limit warning whose answer puts the document live or on hold,
' removal of the Sage lines behind DTO lines flagged as deleted, and the Sage Confirm call chosen
' by DTO kind. The members are overridable so document-specific validators can change the warning
' text or the steps, and one shared instance is exposed.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.SOP
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.Application


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public Class SalesOrderConfirmValidator
        Inherits DTOWarningValidator(Of SalesOrderDTOBase)



        ''' <summary>
        ''' Returns False, leaving the status untouched, when the warning is not accepted. Either
        ''' answer registers both credit-limit exceptions as allowable on the document so saving is
        ''' not stopped by them. Yes makes the document live and sets OnHold to "N"; No puts it on
        ''' hold and sets OnHold to "Y".
        ''' </summary>
        Public Overridable Function CreateCreditOverLimitWarning(objectToValidate As SalesOrderDTOBase, sopORder As SOPOrderReturn) As Boolean
            Dim options As List(Of WarningOption) =
                                            {
                                                New WarningOption("Yes", "Yes"),
                                                New WarningOption("No", "No")}.ToList()
            Dim warningMessageDTO As WarningMessageDTO =
                                           CreateWarningMessageDTO(objectToValidate, "OverCreditLimit",
                                                                   {objectToValidate.Account, OverCreditLimitDocumentType},
                                                                   options, 0, False)
            If MyBase.IgnoreWarning(objectToValidate, warningMessageDTO) Then
                objectToValidate.IsStatusChanged = True
                If warningMessageDTO.SelectedOption.Id = "Yes" Then
                    AllowableWarnings.Add(sopORder, GetType(CustomerHasExceededCreditLimitException))
                    AllowableWarnings.Add(sopORder, GetType(Ex20301Exception))
                    sopORder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive
                    objectToValidate.OnHold = "N"

                ElseIf warningMessageDTO.SelectedOption.Id = "No" Then
                    AllowableWarnings.Add(sopORder, GetType(CustomerHasExceededCreditLimitException))
                    AllowableWarnings.Add(sopORder, GetType(Ex20301Exception))
                    sopORder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold
                    objectToValidate.OnHold = "Y"
                End If
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Fills the second parameter of the OverCreditLimit message; subclasses for other document
        ''' kinds can override it.
        ''' </summary>
        Public Overridable ReadOnly Property OverCreditLimitDocumentType As String
            Get
                Return "Order"
            End Get
        End Property


        ''' <summary>
        ''' Reports by default that detail lines exist; overrides can decide otherwise.
        ''' </summary>
        Protected Overridable Function HasDetailLines(objectToValdate As SalesOrderDTOBase) As Boolean
            Return True
        End Function


        ''' <summary>
        ''' The Sage line behind each deleted DTO line is removed in a retry loop. A known warning
        ''' exception is registered as allowable, or batch stock is retained, and removal is tried
        ''' again. Any other Sage accounting error is reported, marks the result as failed and moves
        ''' on to the next line, while non-Sage exceptions propagate.
        ''' </summary>
        Protected Overridable Function DeleteLines(order As SOPOrderReturn, objectToValidate As SalesOrderDTOBase) As Boolean
            Dim success As Boolean = True

            Dim retainBatchStock As Boolean = False
            For Each lineDTO As SalesOrderItemDTO In objectToValidate.Children
                ' Reset for each line so that retaining batch stock for one line does not carry
                ' over to the next.
                retainBatchStock = False

                If lineDTO.IsDeleted Then
                    Dim line As SOPOrderReturnLine = lineDTO.SageObject

                    Do
                        ' Catch clauses are tried in order, so the specific Sage exception types
                        ' must stay above the general SageAccountingException clause.
                        Try
                            line.RemoveLine(retainBatchStock)
                            Exit Do
                        Catch ex As Sage.Accounting.Exceptions.Ex20471Exception
                            AllowableWarnings.Add(line, GetType(Sage.Accounting.Exceptions.Ex20471Exception))
                        Catch ex As Sage.Accounting.Exceptions.Ex21350Exception
                            AllowableWarnings.Add(line.SOPOrderReturn, GetType(Sage.Accounting.Exceptions.Ex21350Exception))
                        Catch ex As Sage.Accounting.Exceptions.Ex21369Exception
                            AllowableWarnings.Add(line.SOPOrderReturn, GetType(Sage.Accounting.Exceptions.Ex21369Exception))
                        Catch ex As Sage.Accounting.Exceptions.LineHasAllocatedStockException
                            AllowableWarnings.Add(line, GetType(Sage.Accounting.Exceptions.LineHasAllocatedStockException))
                        Catch ex As Sage.Accounting.Exceptions.Ex20284Exception
                            retainBatchStock = True
                        Catch ex As Sage.Accounting.Exceptions.SageAccountingException
                            Me.AddMessage("Generic", ex.Message)
                            success = False
                            Exit Do
                        Catch ex As Exception
                            Throw
                        End Try

                    Loop
                End If
            Next
            Return success
        End Function

        ''' <summary>
        ''' The DTO's runtime type decides which Sage class SageObject is cast to and which Confirm
        ''' overload runs; the function returns True whenever Confirm does not throw.
        ''' </summary>
        Protected Overridable Function ValidateOrder(objectToValidate As SalesOrderDTOBase) As Boolean
            If TypeOf objectToValidate Is QuotationDTO Then
                Dim quotation As SOPQuote = objectToValidate.SageObject
                quotation.Confirm(True)
            ElseIf TypeOf objectToValidate Is ReturnDTO Then
                Dim creditNote As SOPReturn = objectToValidate.SageObject
                creditNote.Confirm(True)
            Else
                Dim sopOrder As SOPOrder = objectToValidate.SageObject
                sopOrder.Confirm(True, False)
            End If
            Return True
        End Function


        Private Shared _instance As Prilelia.API.Common.Validation.IDTOValidator
        ''' <summary>
        ''' Created on first read and then shared by every caller.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As Prilelia.API.Common.Validation.IDTOValidator
            Get
                If _instance Is Nothing Then
                    _instance = New SalesOrderConfirmValidator()
                End If
                Return _instance
            End Get
        End Property

    End Class

End Namespace
