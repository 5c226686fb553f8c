Imports System.Collections.Generic
Imports Spring.Objects.Factory
Imports Spring.Context
Imports Spring.Validation
Imports Spring.Expressions
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core

Namespace Validation
	Public Class PrileliaValidatorGroup
		Inherits ValidatorGroup

		Implements IApplicationContextAware


#Region "Group validation"

		Public Property GroupBaseParameters As String()
		Public Property GroupMessageID As String
		Public Property ValidateDirtyOnly As Boolean

		Private _criticalValidatorFailed As Boolean
		Public ReadOnly Property CriticalValidatorFailed As Boolean
			Get
				Return _criticalValidatorFailed
			End Get
		End Property

		Protected Overrides Function ValidateGroup(contextParams As IDictionary, _
		 errors As IValidationErrors, validationContext As Object) As Boolean
			Dim valid As Boolean = True
			' Reset _criticalValidatorFailed for every validation
			_criticalValidatorFailed = False

			For Each validator As IValidator In Me.Validators
				Dim codisvalidator As PrileliaBaseValidator = Nothing
				Dim criticalValidator As Boolean = False
				Dim currValidator As IValidator
				Dim vrefName As String
				If TypeOf validator Is ValidatorReference Then
					Dim vRef As ValidatorReference = DirectCast(validator, ValidatorReference)
					' Referenced validators are looked up by name in the application context, so
					' ApplicationContext must be set before validation runs.
					currValidator = DirectCast(_applicationContext.GetObject(vRef.Name), IValidator)
					vrefName = vRef.Name
				Else
					currValidator = validator
					vrefName = validator.GetType().Name
				End If
				If TypeOf currValidator Is PrileliaBaseValidator Then
					codisvalidator = DirectCast(currValidator, PrileliaBaseValidator)
					' Group message settings are copied onto each validator before it runs; nested
					' groups receive them too and pass them further down.
					codisvalidator.GroupBaseParameters = GroupBaseParameters
					codisvalidator.GroupMessageID = GroupMessageID

					Dim validatorName As String = codisvalidator.GetType().Name
					' If a validator has set a CRITICAL property then store that information
					criticalValidator = codisvalidator.IsCritical
				ElseIf TypeOf currValidator Is PrileliaValidatorGroup Then
					Dim innerGroupValidator As PrileliaValidatorGroup = DirectCast(currValidator, PrileliaValidatorGroup)
					innerGroupValidator.GroupMessageID = GroupMessageID
					innerGroupValidator.GroupBaseParameters = GroupBaseParameters
				End If

				Dim dto As BusinessDTO = TryCast(validationContext, BusinessDTO)
				Dim currValid As Boolean = True

				If codisvalidator IsNot Nothing AndAlso dto IsNot Nothing Then
					If ValidateDirtyOnly Then
						' Skips only unchanged, non-new DTOs whose validator lacks RunIfNotDirty;
						' a skipped validator cannot change the result or the critical flag.
						If dto.IsDirty = False AndAlso dto.IsNew = False AndAlso codisvalidator.RunIfNotDirty = False Then
							' we do not validate the validator
							Continue For
						Else
							' Each validator is always called, so later validators still run after a
							' failure unless the loop exits below.
							currValid = validator.Validate(validationContext, contextParams, errors)
						End If
					Else
						currValid = validator.Validate(validationContext, contextParams, errors)
					End If
				Else
					currValid = validator.Validate(validationContext, contextParams, errors)
				End If
				valid = valid And currValid

				' Set the flag to true so that the client code can see something BAD happened
				If (Not currValid) And criticalValidator Then _criticalValidatorFailed = True

				' Only the current validator's own result sets the flag and stops the loop.
				If (Not currValid) AndAlso (criticalValidator Or Me.FastValidate) Then
					Exit For
				End If
			Next

			'If a IsValid error state was present, then there should be at least one message in the errorList.
			If Not valid AndAlso errors.GetErrors("errorList").Count = 0 Then
				' A failing validator must add a message under "errorList"; a false result with
				' none there throws here.
				Throw New ValidationException("Validation result is false but no error details have been added")
			End If

			Return valid
		End Function

#Region "IAppCtxAware"
		Private _applicationContext As IApplicationContext
		Public WriteOnly Property ApplicationContext As IApplicationContext Implements IApplicationContextAware.ApplicationContext
			Set(value As IApplicationContext)
				_applicationContext = value
			End Set
		End Property
#End Region

		Public Sub AddMessage(Of T As IBusinessObjectWithSource)(id As String, _
																 params As String())
			' Builtin messages
			Dim action As DTOErrorMessageSource(Of T) = New DTOErrorMessageSource(Of T)(id, New String() {"errorList"})
			Dim paramList As List(Of Expression) = New List(Of Expression)
			For Each pt As String In params
				Dim parsedExpression As IExpression = Expression.Parse(pt)
				paramList.Add(DirectCast(parsedExpression, Expression))
				' Reassigned on every pass so it ends up holding all parsed parameters; with an
				' empty array Parameters is left unset.
				action.Parameters = paramList.ToArray
			Next
			Me.Actions.Add(action)
		End Sub


#End Region
	End Class
End Namespace
