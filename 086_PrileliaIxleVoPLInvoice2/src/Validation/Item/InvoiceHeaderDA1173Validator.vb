' Checks the DA1173 dispute extension on a purchase invoice when that project option is on and the
' extension exists. It covers the pay indicator, the dispute code looked up through CECenacodeDAO
' with "008", and the combined length of the five dispute comments. Each failing check adds its
' own message and clears the result, so one call can report several problems. A known dispute code
' with no date gets the injected current date, while an unknown code has its date cleared.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Item

    ''' <summary>
    ''' Validate the DA1173 item extension values
    ''' </summary>    
    Public Class InvoiceHeaderDA1173Validator
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        'Inject
        Private _CECenacodeDAO As ICECenacodeDAO
        Private _TodaysDate As ITodaysDate

        Public Property CECenacodeDAO As ICECenacodeDAO
            Get
                Return _CECenacodeDAO
            End Get
            Set(value As ICECenacodeDAO)
                _CECenacodeDAO = value
            End Set
        End Property

        Public Property TodaysDate As ITodaysDate
            Get
                Return _TodaysDate
            End Get
            Set(value As ITodaysDate)
                _TodaysDate = value
            End Set
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDTO) As Boolean
            Try
                ' The message parameters are the first comment and the dispute code; when there is
                ' no extension, none are set here.
                If Not objectToValidate.DA1173Extension Is Nothing Then
                    Me.MessageParameters = New List(Of String)(New String() {objectToValidate.DA1173Extension.DisputeComment1, _
                                                                             objectToValidate.DA1173Extension.DisputeCode})
                End If

                Dim result As Boolean = True

                ' Check if da1173 is on
                If Me.ProjectConfig.DA1173 AndAlso Not objectToValidate.DA1173Extension Is Nothing Then
                    ' Item - Validation

                    ' Validate Paymemt Indicator Code just contains block payment (B),
                    ' person handset (H) or invoice paid (P)
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.PayIndicator) AndAlso _
                     (objectToValidate.DA1173Extension.PayIndicator <> "B" AndAlso _
                      objectToValidate.DA1173Extension.PayIndicator <> "H" AndAlso _
                      objectToValidate.DA1173Extension.PayIndicator <> "P") Then
                        ' Reached for a non-blank indicator other than B, H or P; the comparison
                        ' is case-sensitive, so "b" is rejected as well.
                        Me.AddMessage("InvoiceHeaderDA1173ValidatorException.InvalidPayIndicator")
                        result = False
                    End If

                    ' Dispute Comment Validation
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeCode) Then
                        ' A lookup result that is not Nothing means the dispute code is known.
                        If Not CECenacodeDAO.GetData("008", objectToValidate.DA1173Extension.DisputeCode) Is Nothing Then
                            If Not objectToValidate.DA1173Extension.DisputeDate.HasValue Then
                                ' Defaults the dispute date to the injected current date only when
                                ' none was entered; an existing date is kept.
                                objectToValidate.DA1173Extension.DisputeDate = TodaysDate.FullDate
                            End If
                        Else
                            Me.AddMessage("InvoiceHeaderDA1173ValidatorException.InvalidDisputeCode")
                            result = False
                            ' Clears any dispute date, so an unknown code leaves no dispute date
                            ' behind.
                            objectToValidate.DA1173Extension.DisputeDate = Nothing
                        End If
                    End If

                    ' Text message cannot be greater than 150 characters in total
                    Dim length As Integer
                    ' Length stays 0 unless a comment is present; blank or whitespace-only
                    ' comments add nothing to the count.
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeComment1) Then
                        length = objectToValidate.DA1173Extension.DisputeComment1.Length
                    End If
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeComment2) Then
                        length += objectToValidate.DA1173Extension.DisputeComment2.Length
                    End If
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeComment3) Then
                        length += objectToValidate.DA1173Extension.DisputeComment3.Length
                    End If
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeComment4) Then
                        length += objectToValidate.DA1173Extension.DisputeComment4.Length
                    End If
                    If Not String.IsNullOrWhiteSpace(objectToValidate.DA1173Extension.DisputeComment5) Then
                        length += objectToValidate.DA1173Extension.DisputeComment5.Length
                    End If

                    ' The limit applies to the sum, not to each comment. For example, comments of
                    ' 60, 60 and 31 characters give 151 and fail, while a total of exactly 150
                    ' passes.
                    If length > 150 Then
                        Me.AddMessage("InvoiceHeaderDA1173ValidatorException.CommentLengthError")
                        result = False
                    End If

                End If

                ' Exceptions such as a failed lookup reach the caller unchanged, because the Catch
                ' only rethrows.
                Return result
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class

End Namespace
