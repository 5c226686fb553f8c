' Groups the five validators for sales order detail lines into one DTOValidatorGroup. Each
' validator property resolves its concrete validator from InstancesManager under a fixed string
' key the first time it is read. It caches the result in a private field, so later reads return
' the same instance. The Validators override builds its list once, by reading those properties in
' this order: standard, free text, additional charge, comment, project analysis. After that the
' list stays fixed for the life of this group.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class DetailsValidatorGroup
        Inherits DTOValidatorGroup
        Implements IReset

        ''' <summary>
        ''' Each field stays Nothing until its property is first read. The properties are read-only,
        ''' so a resolved validator cannot be swapped afterwards.
        ''' </summary>
        Private _standardLineTypeValidator As IDTOValidator
        Private _freeLineTypeValidator As IDTOValidator
        Private _additionalChargeLineTypeValidator As IDTOValidator
        Private _commentLineTypeValidator As IDTOValidator
        Private _pojectAnalysisValidator As IDTOValidator

        Public ReadOnly Property StandardLineTypeValidator() As IDTOValidator
            Get
                If _standardLineTypeValidator Is Nothing Then
                    ' The key passed to Resolve must match the name the validator is registered
                    ' under. Resolve is asked for the concrete type, and the result is stored as
                    ' IDTOValidator.
                    _standardLineTypeValidator = InstancesManager.Resolve(Of StandardLineTypeValidator)("StandardLineTypeValidator")
                End If
                Return _standardLineTypeValidator
            End Get
        End Property

        Public ReadOnly Property FreeTextLineTypeValidator() As IDTOValidator
            Get
                If _freeLineTypeValidator Is Nothing Then
                    _freeLineTypeValidator = InstancesManager.Resolve(Of FreeTextLineTypeValidator)("FreeTextLineTypeValidator")
                End If
                Return _freeLineTypeValidator
            End Get
        End Property

        Public ReadOnly Property AdditionalChargeLineTypeValidator() As IDTOValidator
            Get
                If _additionalChargeLineTypeValidator Is Nothing Then
                    _additionalChargeLineTypeValidator = InstancesManager.Resolve(Of AdditionalChargeLineTypeValidator)("AdditionalChargeLineTypeValidator")
                End If
                Return _additionalChargeLineTypeValidator
            End Get
        End Property

        Public ReadOnly Property CommentLineTypeValidator() As IDTOValidator
            Get
                If _commentLineTypeValidator Is Nothing Then
                    _commentLineTypeValidator = InstancesManager.Resolve(Of CommentLineTypeValidator)("CommentLineTypeValidator")
                End If
                Return _commentLineTypeValidator
            End Get
        End Property

        Public ReadOnly Property ProjectAnalysisValidator() As IDTOValidator
            Get
                If _pojectAnalysisValidator Is Nothing Then
                    _pojectAnalysisValidator = InstancesManager.Resolve(Of ProjectAnalysisValidator)("ProjectAnalysisValidator")
                End If
                Return _pojectAnalysisValidator
            End Get
        End Property

        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                If _validators Is Nothing Then
                    ' Reading the five properties here makes all of them resolve together, the
                    ' first time the group's validators are requested.
                    _validators = New List(Of IDTOValidator)(
                    {Me.StandardLineTypeValidator,
                    Me.FreeTextLineTypeValidator,
                    Me.AdditionalChargeLineTypeValidator,
                    Me.CommentLineTypeValidator,
                    Me.ProjectAnalysisValidator})
                End If
                Return _validators
            End Get
        End Property

        Public Sub Reset() Implements IReset.Reset

        End Sub

    End Class
End Namespace
