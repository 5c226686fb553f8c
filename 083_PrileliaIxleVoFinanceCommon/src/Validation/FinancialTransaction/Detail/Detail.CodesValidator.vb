' Both classes decide how a detail line's GL code is checked by configuring an injected GL code
' validator and then delegating to it. Suspended codes are refused on every call. With a
' ProjectCode, the project details group must pass first, then a missing NominalCode is filled
' from GeneratedGLCode, and the GL check runs in ViaProjectOnly mode; without one it runs in
' NotViaProject mode. The GL validator is shared state whose flags are overwritten on every call,
' so they are set before each Validate.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail

    Public Class CodesValidatorNew

        Inherits Prilelia.IxleVo.Common.SEDTOValidatorNew(Of Prilelia.IxleVo.Finance.Types.Financial.FinancialTransDetailDTO)

        ''' <summary>
        ''' Both validators must be assigned before InternalValidate runs, since it dereferences
        ''' them without a check.
        ''' </summary>
        Private _ProjectDetailsValidatorGroupNew As API.Common.Validation.IDTOValidatorGroup
        Private _GLCodeValidatorNew As Prilelia.IxleVo.Finance.Common.Validation.GL.GLCodeValidatorNew

        Public Property ProjectDetailsValidatorGroupNew() As API.Common.Validation.IDTOValidatorGroup
            Get
                Return _ProjectDetailsValidatorGroupNew
            End Get
            Set(ByVal value As API.Common.Validation.IDTOValidatorGroup)
                _ProjectDetailsValidatorGroupNew = value
            End Set
        End Property

        Public Property GLCodeValidatorNew() As Prilelia.IxleVo.Finance.Common.Validation.GL.GLCodeValidatorNew
            Get
                Return _GLCodeValidatorNew
            End Get
            Set(ByVal value As Prilelia.IxleVo.Finance.Common.Validation.GL.GLCodeValidatorNew)
                _GLCodeValidatorNew = value
            End Set
        End Property

        Protected Overloads Overrides Function InternalValidate(ByVal prglDetail As Prilelia.IxleVo.Finance.Types.Financial.FinancialTransDetailDTO) As Boolean

            GLCodeValidatorNew.AllowSuspended = False

            If Not String.IsNullOrWhiteSpace(prglDetail.ProjectCode) Then
                GLCodeValidatorNew.ProjectAllowDirect = GL.ProjectAllowDirectEnum.ViaProjectOnly

                ' When the project details group fails, control reaches End Function and the
                ' Boolean result defaults to False, so the GL check is skipped.
                If ProjectDetailsValidatorGroupNew.Validate(prglDetail) Then

                    ' Filling NominalCode here changes the DTO itself, so the GL validator and
                    ' later consumers see the generated code; an existing NominalCode is kept.
                    If prglDetail.NominalCode Is Nothing Then
                        prglDetail.NominalCode = prglDetail.GeneratedGLCode
                    End If

                    Return GLCodeValidatorNew.Validate(prglDetail)
                End If

            Else
                ' A whitespace-only ProjectCode also lands here and is treated as no project.
                GLCodeValidatorNew.ProjectAllowDirect = GL.ProjectAllowDirectEnum.NotViaProject
                Return GLCodeValidatorNew.Validate(prglDetail)

            End If

        End Function

    End Class

    Public Class CodesValidator

        Inherits Spring.Validation.ValidatorGroup

        Private _ProjectDetailsValidator As Spring.Validation.ValidatorGroup
        Private _GLCodeValidator As Prilelia.IxleVo.Finance.Common.Validation.GL.IGLCodeValidator

        Public Property ProjectDetailsValidator() As Spring.Validation.ValidatorGroup
            Get
                Return _ProjectDetailsValidator
            End Get
            Set(ByVal value As Spring.Validation.ValidatorGroup)
                _ProjectDetailsValidator = value
            End Set
        End Property

        Public Property GLCodeValidator() As Prilelia.IxleVo.Finance.Common.Validation.GL.IGLCodeValidator
            Get
                Return _GLCodeValidator
            End Get
            Set(ByVal value As Prilelia.IxleVo.Finance.Common.Validation.GL.IGLCodeValidator)
                _GLCodeValidator = value
            End Set
        End Property

        Protected Overrides Function ValidateGroup(ByVal contextParams As IDictionary, ByVal errors As Spring.Validation.IValidationErrors, ByVal validationContext As Object) As Boolean

            ' DirectCast throws InvalidCastException if the validation context is not an
            ' IFinancialTransDetail.
            Dim transDetail As IFinancialTransDetail = DirectCast(validationContext, IFinancialTransDetail)

            GLCodeValidator.AllowSuspended = False

            If Not String.IsNullOrWhiteSpace(transDetail.ProjectCode) Then
                GLCodeValidator.ProjectAllowDirect = GL.ProjectAllowDirectEnum.ViaProjectOnly

                ' The shared errors collection is passed on, so project messages and GL messages
                ' end up together.
                If ProjectDetailsValidator.Validate(transDetail, errors) Then

                    If transDetail.NominalCode Is Nothing Then
                        transDetail.NominalCode = transDetail.GeneratedGLCode
                    End If

                    Return GLCodeValidator.Validate(transDetail, errors)
                End If

                Return False

            Else
                GLCodeValidator.ProjectAllowDirect = GL.ProjectAllowDirectEnum.NotViaProject
                Return GLCodeValidator.Validate(transDetail, errors)

            End If

        End Function

    End Class

End Namespace
