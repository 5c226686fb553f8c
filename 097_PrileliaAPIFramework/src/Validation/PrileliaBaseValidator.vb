' Base classes for DTO validators built on Spring's simple validator. PrileliaBaseValidator
' supplies the interface members and a typed Validate that forwards to the object overload.
' BaseValidator(Of T) implements that overload by converting to T, clearing earlier actions and
' calling the subclass's typed Validate. Subclasses report failures through AddMessage, which adds
' error actions whose parameters are parsed from BaseProperties followed by per-call strings.
Imports System.Runtime.CompilerServices
Imports Spring.Validation
Imports Spring.Expressions
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.API.Common.Validation

Namespace Validation
Public MustInherit Class PrileliaBaseValidator
    Inherits BaseSimpleValidator
    Implements IIgnorableEventRaiser
    Implements IDTOValidator

    Friend Property GroupBaseParameters As String()
    Friend Property GroupMessageID As String

    ''' <summary>
    ''' Defaults to True; a subclass overrides it to mark its validator as not critical.
    ''' </summary>
    Protected Overridable ReadOnly Property InternalIsCritical() As Boolean = True

    Public ReadOnly Property IsCritical As Boolean Implements IDTOValidator.IsCritical
        Get
            Return InternalIsCritical
        End Get
    End Property

    ''' <summary>
    ''' Forwarding to the object overload routes the call through BaseValidator's conversion to T.
    ''' </summary>
    Public Overloads Function Validate(ByVal objectToValidate As Prilelia.DTO.Base.BusinessDTO) As Boolean Implements IDTOValidator.Validate
        Return Validate(CObj(objectToValidate))
    End Function

    Public Overridable ReadOnly Property RunIfNotDirty As Boolean Implements Prilelia.DTO.Base.Interfaces.IIgnorableEventRaiser.RunIfNotDirty
        Get
            Return False
        End Get
    End Property

    Public Property Mode As ValidationMode Implements IDTOValidator.ValidationMode

End Class

Public MustInherit Class BaseValidator(Of T)
    Inherits PrileliaBaseValidator

    Property Logger As Global.Common.Logging.ILog

    Protected MustOverride Overloads Function Validate(ByVal cbDetail As T) As Boolean
    Protected MustOverride ReadOnly Property BaseProperties As String()

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The conversion to T happens before the actions are cleared, so an object of another type
    ''' throws and leaves the previous actions in place.
    ''' </summary>
    Protected Overrides Function Validate(ByVal objectToValidate As Object) As Boolean
        Dim cbDetail As T = objectToValidate
        Me.Actions.Clear()
        Return Validate(cbDetail)
    End Function

    ''' <summary>
    ''' Each read returns a new array holding the single provider name "errorList".
    ''' </summary>
    Protected ReadOnly Property DefaultProviders() As String()
        Get
            Return {"errorList"}
        End Get
    End Property

    Protected Function CreateErrorMessageAction(ByVal messageId As String, ByVal providers As String()) As ErrorMessageAction(Of T)
        Return New ErrorMessageAction(Of T)(messageId, providers)
    End Function

    ''' <summary>
    ''' Reached through AddMessage(id) with Nothing, so only BaseProperties become parameters.
    ''' </summary>
    Private Overloads Sub AddMessage(ByVal messageId As String, ByVal propertyParams As String())
        Dim msg As ErrorMessageAction(Of T) = CreateErrorMessageAction(messageId, Me.DefaultProviders)

        AddParameters(msg, propertyParams)

        Me.Actions.Add(msg)
    End Sub

    Protected Overloads Sub AddMessage(ByVal messageId As String, ByVal sourceId As Object, ByVal propertyParams As String())
        Dim msg As New ErrorMessageAction(Of T)(messageId, sourceId, propertyParams)

        AddParameters(msg, propertyParams)

        Actions.Add(msg)
    End Sub

    Protected Overridable Overloads Sub AddMessage(ByVal id As String)
        AddMessage(id, CType(Nothing, String()))
    End Sub

    ''' <summary>
    ''' No parameters are set here, not even BaseProperties.
    ''' </summary>
    Protected Overridable Overloads Sub AddMessage(ByVal messageId As String, ByVal sourceId As Object)
        Dim msg As New ErrorMessageAction(Of T)(messageId, sourceId, New String() {})
        Actions.Add(msg)
    End Sub

    ''' <summary>
    ''' BaseProperties come first, then propertyParams, each parsed as a Spring expression:
    ''' BaseProperties {"Id"} with params {"Name"} give [Id, Name].
    ''' </summary>
    Protected Sub AddParameters(ByVal message As ErrorMessageAction(Of T), ByVal propertyParams As String())

        Dim parameters = New List(Of Expression)
        Dim counter As Integer = 0

        If Not Me.BaseProperties Is Nothing Then
            For Each baseProp As String In Me.BaseProperties
                Dim ex As IExpression = Expression.Parse(baseProp)
                parameters.Add(ex)
                counter += 1
            Next
        End If

        If Not propertyParams Is Nothing Then
            For Each propertyParam As String In propertyParams
                Dim ex As IExpression = Expression.Parse(propertyParam)
                parameters.Add(ex)
                counter += 1
            Next
        End If

        message.Parameters = parameters.ToArray
    End Sub

    Protected Sub TraceLog(ByVal message As String)
        If Not (Logger Is Nothing) Then
            Logger.Trace(message)
        End If
    End Sub

    ''' <summary>
    ''' Message placeholders follow String.Format; nothing is formatted when Logger is unset.
    ''' </summary>
    Protected Sub TraceLog(ByVal message As String, ByVal ParamArray params As Object())
        If Not (Logger Is Nothing) Then
            Logger.Trace(String.Format(message, params))
        End If
    End Sub
End Class
End Namespace
