' Validates general ledger codes by handing each DTO and a set of options to an injected
' IValidGLCode. Each validator copies its own settings into a fresh ValidGLCodeOptions on every
' call. A Nothing result means the code passed. Otherwise the result's message id, and any extra
' field names, become a validation message and the call returns False. The "New" variant takes a
' BusinessDTO and casts it to IGLCodeDetails. A validator group collects five project-related
' validators into a list, and two small classes carry options and results.
#Region "Imports"
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.GL
#End Region 'Imports

Namespace Validation.GL

    Public Class GLCodeValidator
        Inherits SEDTOValidator(Of IGLCodeDetails)
        Implements IGLCodeValidator

#Region "Properties"
        Public Property ValidGLCode As IValidGLCode
        ''' <summary>
        ''' The initializer sets None, but the constructor then replaces it with NotViaProject, so a
        ''' new instance starts with NotViaProject.
        ''' </summary>
        Property ProjectAllowDirect As ProjectAllowDirectEnum = ProjectAllowDirectEnum.None Implements IGLCodeValidator.ProjectAllowDirect
        Property AllowShortCodes As Boolean = True Implements IGLCodeValidator.AllowShortCodes
        Property AllowGeneratedCodes As Boolean = True Implements IGLCodeValidator.AllowGeneratedCodes
        ''' <summary>
        ''' Reads straight from ValidGLCode, so that property must be assigned before this one is
        ''' read.
        ''' </summary>
        Public ReadOnly Property IsShortCode As Boolean Implements IGLCodeValidator.IsShortCode
            Get
                Return Me.ValidGLCode.IsShortCode
            End Get
        End Property
        Public Property AllowSuspended As Boolean = False Implements IGLCodeValidator.AllowSuspended
        ''' <summary>
        ''' Gives the base class these two property names of the validated DTO.
        ''' </summary>
        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return New String() {"SourceID", "NominalCode"}
            End Get
        End Property
#End Region 'Properties

#Region "Methods"
        Protected Overrides Function Validate(glCodeDTO As IGLCodeDetails) As Boolean
            Dim validationOptions As ValidGLCodeOptions
            ' A new options object is built on each call, so changes to this validator's
            ' properties take effect on the next validation.
            validationOptions = New ValidGLCodeOptions() With {.AllowSuspended = Me.AllowSuspended,
                                                               .AllowShortCodes = Me.AllowShortCodes,
                                                               .ProjectAllowDirect = Me.ProjectAllowDirect,
                                                               .AllowGeneratedCodes = Me.AllowGeneratedCodes}

            ' A Nothing result means the code is valid. A non-Nothing result describes the
            ' failure.
            Dim validateResult As ValidGLCodeResultDTO = Me.ValidGLCode.Validate(glCodeDTO, validationOptions)
            If validateResult IsNot Nothing Then
                ' A result built with only a message id leaves AdditionFieldNames as Nothing, so
                ' the message is added without arguments. Otherwise the names pass through
                ' APIUtils.Literal first.
                If validateResult.AdditionFieldNames Is Nothing Then
                    Me.AddMessage(validateResult.MessageId)
                Else
                    Me.AddMessage(validateResult.MessageId, Prilelia.API.Framework.APIUtils.Literal(validateResult.AdditionFieldNames))
                End If
                Return False
            End If

            Return True
        End Function
#End Region 'Methods

#Region "Construction"
        Public Sub New()
            ProjectAllowDirect = ProjectAllowDirectEnum.NotViaProject
        End Sub
#End Region 'Construction

    End Class

    ''' <summary>
    ''' Applies the same rules as GLCodeValidator, for callers that hold an untyped BusinessDTO.
    ''' </summary>
    Public Class GLCodeValidatorNew
        Inherits SEDTOValidatorNew(Of Prilelia.DTO.Base.BusinessDTO)
        Implements IGLCodeValidatorNew

#Region "Properties"
        Public Property ValidGLCode As IValidGLCode
        Public Property ProjectAllowDirect As ProjectAllowDirectEnum = ProjectAllowDirectEnum.None Implements IGLCodeValidatorNew.ProjectAllowDirect
        Public Property AllowShortCodes As Boolean = True Implements IGLCodeValidatorNew.AllowShortCodes
        Public Property AllowGeneratedCodes As Boolean = True Implements IGLCodeValidatorNew.AllowGeneratedCodes
        Public ReadOnly Property IsShortCode As Boolean Implements IGLCodeValidatorNew.IsShortCode
            Get
                Return Me.ValidGLCode.IsShortCode
            End Get
        End Property
        Public Property AllowSuspended As Boolean = False Implements IGLCodeValidatorNew.AllowSuspended


#End Region 'Properties

#Region "Methods"
        Protected Overrides Function InternalValidate(objectToValidate As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim validationOptions As ValidGLCodeOptions
            validationOptions = New ValidGLCodeOptions() With {.AllowSuspended = Me.AllowSuspended,
                                                               .AllowShortCodes = Me.AllowShortCodes,
                                                               .ProjectAllowDirect = Me.ProjectAllowDirect,
                                                               .AllowGeneratedCodes = Me.AllowGeneratedCodes}

            ' The object must implement IGLCodeDetails, or this cast throws.
            Dim validateResult As ValidGLCodeResultDTO = Me.ValidGLCode.Validate(CType(objectToValidate, IGLCodeDetails), validationOptions)
            If validateResult IsNot Nothing Then
                If validateResult.AdditionFieldNames Is Nothing Then
                    MyBase.AddMessage(validateResult.MessageId)
                Else
                    Me.AddMessage(validateResult.MessageId, Prilelia.API.Framework.APIUtils.Literal(validateResult.AdditionFieldNames))
                End If
                Return False
            End If

            Return True
        End Function
#End Region 'Methods

#Region "Construction"
        Public Sub New()
            ProjectAllowDirect = ProjectAllowDirectEnum.NotViaProject
        End Sub
#End Region 'Construction

    End Class


    ''' <summary>
    ''' Groups five separately injected project-related validators so they can run as one unit.
    ''' </summary>
    Public Class ProjectDetailsValidatorGroupNew
        Inherits Prilelia.API.Common.Validation.DTOValidatorGroup

#Region "Properties"
        Public Property ExpRevCodeValidatorNew As Prilelia.API.Common.Validation.IDTOValidator
        Public Property ProjectCodeValidatorNew As Prilelia.API.Common.Validation.IDTOValidator
        Public Property ProjectPartialValidatorNew As Prilelia.API.Common.Validation.IDTOValidator
        Public Property PRGLIntegrationValidatorNew As Prilelia.API.Common.Validation.IDTOValidator
        Public Property NoProjectOnVATLineNew As Prilelia.API.Common.Validation.IDTOValidator
#End Region 'Properties

#Region "Methods"
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                ' A new list is built on each read, in a fixed order. Any property left unassigned
                ' becomes a Nothing entry in it.
                Return New Prilelia.API.Common.Validation.IDTOValidator() {Me.ExpRevCodeValidatorNew, Me.ProjectCodeValidatorNew, Me.ProjectPartialValidatorNew, Me.PRGLIntegrationValidatorNew, Me.NoProjectOnVATLineNew}.ToList()
            End Get
        End Property
#End Region 'Methods

    End Class

#Region "DTO"

    ''' <summary>
    ''' Describes a failed GL code check. Only the message id and the optional field names are
    ''' carried.
    ''' </summary>
    Public Class ValidGLCodeResultDTO
        Public Property MessageId As String
        Public Property AdditionFieldNames As String()

        Public Sub New()
        End Sub

        Public Sub New(ByVal messageId As String)
            Me.MessageId = messageId
        End Sub

        ''' <summary>
        ''' Because of ParamArray, New("id", "a", "b") gives AdditionFieldNames {"a","b"}. New("id")
        ''' alone binds to the single-argument overload, which leaves the array as Nothing.
        ''' </summary>
        Public Sub New(ByVal messageId As String, ByVal ParamArray additionFieldNames As String())
            Me.MessageId = messageId
            Me.AdditionFieldNames = additionFieldNames
        End Sub

    End Class

    ''' <summary>
    ''' Standalone defaults: short codes and suspended codes are off, generated codes are on, and
    ''' direct project use is None. The validators overwrite all four fields on every call.
    ''' </summary>
    Public Class ValidGLCodeOptions

        Public Sub New()
        End Sub

        Public Property ProjectAllowDirect As ProjectAllowDirectEnum = ProjectAllowDirectEnum.None
        Public Property AllowShortCodes As Boolean
        Public Property AllowSuspended As Boolean
        Public Property AllowGeneratedCodes As Boolean = True
    End Class


#End Region 'DTO

End Namespace
