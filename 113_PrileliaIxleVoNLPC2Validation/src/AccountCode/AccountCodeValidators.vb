' Holds four account-code rules that each inspect an AccountCodeDTO and either add a keyed message
' and return False or return True. One rule lets an event subscriber refuse overwriting an
' existing code. Two rules reject a revalue flag or a currency, based on configuration and on the
' cost-centre code structure. The last fills posting and creation defaults, on new records only.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace AccountCode

    Public Class RecordExistValidator
        Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

        Public Property AccountCodeDAO As Finance.Common.Data.GL.IAccountCodeDAO

        ''' <summary>
        ''' Starts with isUpdate set to True and raises RecordExist only when the DAO finds a stored
        ''' record with the same Code. A handler may clear the ByRef flag to refuse the update. When
        ''' no record is found, or no handler clears the flag, the check passes.
        ''' </summary>
        Protected Overrides Function InternalValidate(objectToValidate As AccountCodeDTO) As Boolean

            Const isValidationOK As Boolean = True
            Dim isUpdate As Boolean = True

            Dim accountCode As AccountCodeDTO = AccountCodeDAO.GetData(objectToValidate.Code)

            If accountCode IsNot Nothing Then
                RaiseEvent RecordExist(objectToValidate, isUpdate)
            End If

            If isUpdate = False Then
                AddMessage("RecordExistValidator.DoNotAllowUpdates")
                Return False
            End If

            Return isValidationOK
        End Function

        Public Event RecordExist(postingCode As AccountCodeDTO, ByRef bUpdateRecord As Boolean)
    End Class

    Public Class ReValueValidator
        Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

        Private _PropertiesValidated As List(Of String) = New List(Of String) From {"ReValue"}

        Protected Overrides Function InternalValidate(objectToValidate As AccountCodeDTO) As Boolean
            ' The parameters are set before the check, so any message raised below carries the
            ' submitted revalue value.
            MessageParameters = New List(Of String) From {objectToValidate.Revalue.ToString()}

            ' Fails only when all three conditions hold: the account type is P, the NLREVALUE
            ' setting is exactly NO, and revalue is not False.
            If objectToValidate.AccountType = "P" AndAlso
               SageConfig.GetString("NLREVALUE") = "NO" AndAlso
               objectToValidate.Revalue <> False Then

                AddMessage("ReValueValidator.InvalidReValue")
                Return False
            End If

            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return _PropertiesValidated
            End Get
        End Property
    End Class

    Public Class SetDefaultValues
        Inherits MasterDTOValidatorBase(Of AccountCodeDTO)

        Protected Overrides Function InternalValidate(objectToValidate As AccountCodeDTO) As Boolean
            With objectToValidate
                ' Existing records keep their stored flags and only new ones take defaults;
                ' NLDIRECT is mapped to the text Y or N rather than to a Boolean.
                If .IsNew Then
                    .DirectPosting = If(SageConfig.GetBool("NLDIRECT"), "Y", "N")
                    .SummaryPosting = SageConfig.GetBool("NLSUMM")
                    .Suspended = False
                    .AllowCreate = SageConfig.GetBool("NLAUTO")
                End If
            End With

            Return True
        End Function
    End Class

    Public Class CurrencyNoCostCentreValidator
        Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

        Public Property CodeStructureProvider As Finance.Common.CodeStructureProvider
        Private _PropertiesValidated As List(Of String) = New List(Of String) From {
            "CurrencyCode"
        }

        Protected Overrides Function InternalValidate(objectToValidate As AccountCodeDTO) As Boolean

            Dim codeStructureCostCentre As Finance.Common.StructuredCode
            codeStructureCostCentre = CodeStructureProvider.GetCostCentre

            ' A currency is refused whenever cost centres are configured. A cost-centre CodeLength
            ' of 3 with CurrencyCode EUR fails, while a CodeLength of 0 lets any currency through.
            If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) AndAlso
               codeStructureCostCentre.CodeLength <> 0 Then

                AddMessage("CostCentreValidator.NoCurrencyForCostCentres")
                Return False
            End If

            Return True
        End Function
        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return _PropertiesValidated
            End Get
        End Property

    End Class

End Namespace
