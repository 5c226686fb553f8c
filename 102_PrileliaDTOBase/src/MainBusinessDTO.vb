Imports System.Runtime.Serialization
Imports System.Linq
'''<summary> 
''' This Is Class that Is used by all Main business DTOs.
''' </summary>
''' <remarks></remarks>
<DataContract(IsReference:=True)>
Public MustInherit Class MainBusinessDTO
    Inherits BusinessDTO
    Implements Core.IMainBusinessObject

#Region "Protected Fields"
    ''' <summary>
    ''' Created lazily by ErrorList, so the getter never returns Nothing.
    ''' </summary>
    Private _errorList As List(Of ErrorMessageDTO)
     
#End Region

#Region "Constructor"
    '''<summary> 
    ''' Warning this constructor should only be used from tests.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary> 
    ''' This contains errors from before save , during save or during validation
    ''' In some cases,do not add Warning Handle could also just add an error 
    ''' and get it handled in the response of the save callback
    ''' </summary>
    ''' <remarks></remarks>
    <DataMember()>
    Public Property ErrorList() As List(Of ErrorMessageDTO) Implements Core.IMainBusinessObject.ErrorList
        Get
            ' Setting Nothing is allowed; the next read replaces it with a new empty list.
            If _errorList Is Nothing Then
                _errorList = New List(Of ErrorMessageDTO)
            End If
            Return _errorList
        End Get
        Set(ByVal value As List(Of ErrorMessageDTO))
            _errorList = value
        End Set
    End Property
    Public ReadOnly Property HasWarnings() As Boolean Implements Core.IMainBusinessObject.HasWarnings
        Get
            ' Any entry that is a WarningMessageDTO counts, whether or not it was ignored or
            ' handled.
            Return ErrorList.Any(Function(errorMessageDTO)
                                     Return TypeOf errorMessageDTO Is WarningMessageDTO
                                 End Function)
        End Get
    End Property
    'Does not count if an individual Changes/Cancels the warning
    Public ReadOnly Property HasWarningsNotIgnoredOrHandled() As Boolean Implements Core.IMainBusinessObject.HasWarningsNotIgnoredOrHandled
        Get
            ' Only WasIgnored is checked here; HasBeenHandled plays no part.
            Return ErrorList.Any(Function(errorMessageDTO)
                                     Return TypeOf errorMessageDTO Is WarningMessageDTO AndAlso
                                             Not DirectCast(errorMessageDTO, WarningMessageDTO).WasIgnored
                                 End Function)
        End Get
    End Property
    'This means warnings are showing on the Validator.
    'This means warnings has not been seen by the user yet.
    'Use this when ignoring warnings hasn't been set to false before the first save
    'And now you need to check that I aren't being let through by mistake.
    Public ReadOnly Property HasWarningsNotHandled() As Boolean
        Get
            ' Only HasBeenHandled is checked here; WasIgnored plays no part.
            Return ErrorList.Any(Function(errorMessageDTO)
                                     Return TypeOf errorMessageDTO Is WarningMessageDTO AndAlso
                                         Not errorMessageDTO.HasBeenHandled
                                 End Function)
        End Get
    End Property
    'This means the error list holds an error and not only warnings.
    Public ReadOnly Property HasErrors() As Boolean Implements Core.IMainBusinessObject.HasErrors
        Get
            Return ErrorList.Any(Function(errorMessageDTO)
                                     ' Everything that is not a WarningMessageDTO is treated
                                     ' as an error.
                                     Return Not TypeOf errorMessageDTO Is WarningMessageDTO
                                 End Function)
        End Get
    End Property

    'It means it is an error or a warning that has not been ignored.
    Public ReadOnly Property HasErrorsOrCancelledWarnings() As Boolean
        Get
            Return HasErrors OrElse HasWarningsNotIgnoredOrHandled
        End Get
    End Property

    'If NOT checked then everything gets saved, If checked then record with warnings
    '  don't get saved, they need to have their warnings resolved or ignored.
    <DataMember()>
    Public Property IgnoreAllWarnings As Boolean Implements Core.IMainBusinessObject.IgnoreAllWarnings

    'If the users ignore the warnings then you hold them here
    <DataMember()>
    Private Property _ignoreWarningsResponses As WarningsResponsesList
    ''' <summary>
    ''' The private member is the one serialised, so the user's ignore responses travel with the
    ''' record, while this property is not a data member.
    ''' </summary>
    Public Overrides Property IgnoreWarnings() As WarningsResponsesList
        Get

            If _ignoreWarningsResponses Is Nothing Then
                _ignoreWarningsResponses = New WarningsResponsesList
            End If
            Return _ignoreWarningsResponses
        End Get
        Set(ByVal value As WarningsResponsesList)

        End Set
    End Property

    ''' <summary>
    ''' This is not a data member, so it is kept only on the side that measured it.
    ''' </summary>
    Public Property TimeToProcess As Long

    <DataMember()>
    Public Property TrueChildTotal As Integer

    <DataMember()>
    Public Property AlreadyProcessed As Integer

    <DataMember()>
    Public Property ContinueSaveAfterError As Boolean


    ''' <summary>
    ''' Set only by CalculateTotals and not serialised, so these counts are zero until it runs
    ''' on this side.
    ''' </summary>
    Private Property _itemsAdded As Integer
    Public ReadOnly Property ItemsAdded() As Integer
        Get
            Return _itemsAdded
        End Get
    End Property

    Private Property _itemsUpdated As Integer
    Public ReadOnly Property ItemsUpdated() As Integer
        Get
            Return _itemsUpdated
        End Get
    End Property
    Private Property _validItems As Integer
    Public ReadOnly Property ValidItems() As Integer
        Get
            Return _validItems
        End Get
    End Property
    ''' <summary> This sets three new totals for how many Items have been added And updated.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CalculateTotals()
        ' Counts are reset first so that repeat calls do not add up.
        _itemsAdded = 0
        _itemsUpdated = 0
        _validItems = 0
        If Children Is Nothing Then Return
        For Each businessDTO As BusinessDTO In Children
            ' A saved new item counts as added and a saved existing item as updated, so each
            ' saved child is counted once.
            If businessDTO.IsSaved AndAlso businessDTO.IsNew Then
                _itemsAdded += 1
            End If
            If businessDTO.IsSaved AndAlso Not businessDTO.IsNew Then
                _itemsUpdated += 1
            End If

            ' Only existing items count as valid, so a valid new item is never included.
            If businessDTO.IsValid AndAlso Not businessDTO.IsNew Then
                _validItems += 1
            End If
        Next
    End Sub
    Public Overridable Function IsEmpty() As Boolean
        ' Derived types may override this when emptiness depends on more than Children.
        Return Children.Count = 0
    End Function

    Public Property DoNotCleanUp As Boolean
#End Region

End Class

''' <summary>
''' Holds the warnings the user chose to ignore; IsOnList finds whether an incoming warning is
''' already covered.
''' </summary>
<CollectionDataContract>
Public Class WarningsResponsesList
    Inherits List(Of WarningMessageDTO)

    ''' <summary>
    ''' Returns the first stored warning that covers the one given, or Nothing if none does.
    ''' </summary>
    Public Function IsOnList(ByVal warningDTO As WarningMessageDTO) As WarningMessageDTO
        For Each errorMessageDTO As ErrorMessageDTO In Me
            Dim warningMessageDTO As WarningMessageDTO = TryCast(errorMessageDTO, WarningMessageDTO)
            If warningMessageDTO IsNot Nothing AndAlso
                warningDTO.MessageId = errorMessageDTO.MessageId Then

                ' IgnoreById matches on MessageId alone, regardless of context or parameters.
                If warningMessageDTO.IgnoreById = True Then Return warningMessageDTO
                Dim allIsTrue As Boolean = True
                Dim parameterIndex As Integer = 0
                ' Otherwise the context must match, and the parameters must be both absent or
                ' the incoming ones must match stored ones in order.
                If Not errorMessageDTO.Context = warningDTO.Context Then
                    allIsTrue = False
                ElseIf errorMessageDTO.Parameters Is Nothing And Not warningDTO.Parameters Is Nothing Then
                    allIsTrue = False
                ElseIf Not errorMessageDTO.Parameters Is Nothing And warningDTO.Parameters Is Nothing Then
                    allIsTrue = False
                ElseIf Not errorMessageDTO.Parameters Is Nothing Then
                    ' The stored list may be longer: stored {"A","B","C"} matches incoming
                    ' {"A","B"}, but incoming {"A","B","C","D"} does not.
                    For Each parameter As String In warningDTO.Parameters
                        If (errorMessageDTO.Parameters.Count - 1 < parameterIndex) OrElse
                            Not (errorMessageDTO.Parameters(parameterIndex) = parameter) Then
                            allIsTrue = False
                            Exit For
                        End If
                        parameterIndex += 1
                    Next parameter
                End If

                If allIsTrue = True Then Return warningMessageDTO
            End If
        Next errorMessageDTO
        Return Nothing
    End Function
End Class
