Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PL


Namespace Validation.Item
    <Serializable()>
    Public Class RetentionCodeValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        'Injected
        Private _CERacodeDAO As ICERaCodeDAO

        Public Property CERacodeDAO As ICERaCodeDAO
            Get
                Return _CERacodeDAO
            End Get
            Set(value As ICERaCodeDAO)
                _CERacodeDAO = value
            End Set
        End Property

        ''' <summary>
        ''' This is only necessary if DA0370 is activated
        ''' It is necessary to justify the display on screen when needed
        ''' </summary>
        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDTO) As Boolean
            Dim result As Boolean = True
            ' The parameter holds the code as entered, before any defaulting below.
            Me.MessageParameters = New List(Of String)(New String() {objectToValidate.DefaultRetentionCode})

            Try
                With objectToValidate
                    ' With DA0370 off the validator always passes and leaves the code untouched.
                    If Me.ProjectConfig.DA0370 Then

                        ' A blank code is replaced by the supplier's retention code, which is not
                        ' looked up. Without a supplier account, which the supplier check reports,
                        ' the code stays blank.
                        If String.IsNullOrWhiteSpace(.DefaultRetentionCode) Then
                            'Default
                            Dim supplier As SupplierDTO = TryCast(objectToValidate.AccountDTO, SupplierDTO)
                            If supplier IsNot Nothing Then
                                .DefaultRetentionCode = supplier.RetentionCode
                            End If
                        ElseIf Not String.IsNullOrWhiteSpace(.DefaultRetentionCode) Then
                            ' A code the user entered must exist in the retention code table.
                            If CERacodeDAO.GetData(objectToValidate.DefaultRetentionCode) Is Nothing Then
                                Me.AddMessage("RetentionCodeValidator.InvalidRetentionCode")
                                result = False
                            End If
                        End If
                    Else
                        'Do nothing - needed for init
                        Return result
                    End If
                End With

                Return result
            Catch ex As Exception
                ' Rethrown unchanged, keeping the original stack trace.
                Throw
            End Try
        End Function
    End Class
End Namespace
