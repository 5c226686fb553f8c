' Extends the error message DTO with a list of warning options, a selected option and a default
' option index, and flags for ignoring the warning and applying a choice to all. The default
' indexer finds an option's position by Id. CopyFrom runs the base copy and then copies these
' members, putting the same option objects into a new list. Equals adds an ordered,
' element-by-element option comparison to the base equality, and the copy constructor fills a new
' object through CopyFrom.
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.prilelia.co.uk")> _
Public Class WarningMessageDTO
    Inherits ErrorMessageDTO

    <DataMember> Public Property OptionList As List(Of WarningOption)
    <DataMember> Public Property SelectedOption As WarningOption = Nothing
    <DataMember> Public Property AllowGlobalIgnore As Boolean = True
    <DataMember> Public Property WasIgnored As Boolean = False
    <DataMember> Public Property DefaultOption As Integer = 0
    <DataMember> Public Property AcceptsGlobalIgnore As Boolean
    <DataMember> Public Property IgnoreById As Boolean = True
    <DataMember> Public Property AllowApplyToAll As Boolean = True

    ''' <summary>
    ''' Counts the options before the first matching Id, which gives a zero-based index: for ids A,
    ''' B, C, looking up B gives 1 and looking up D gives 3, which equals Count. A Nothing
    ''' OptionList throws.
    ''' </summary>
    Default Public ReadOnly Property FindOptionForId(id As String) As Integer
        Get
            Return OptionList.TakeWhile(Function(warningOption) warningOption.Id <> id).Count()
        End Get
    End Property

    Public Overloads Sub CopyFrom(ByVal source As WarningMessageDTO)
        MyBase.CopyFrom(source)

        With source
            Me.IgnoreById = .IgnoreById
            Me.AllowGlobalIgnore = .AllowGlobalIgnore
            Me.AcceptsGlobalIgnore = .AcceptsGlobalIgnore
            Me.DefaultOption = .DefaultOption
            Me.WasIgnored = .WasIgnored
            Me.SelectedOption = .SelectedOption


            ' A Nothing source list leaves this object's own OptionList as it was rather than
            ' clearing it.
            If .OptionList IsNot Nothing Then
                ' Only the list is new; the WarningOption objects in it are shared with the
                ' source.
                Dim options = New List(Of WarningOption)

                For Each opt In .OptionList
                    options.Add(opt)
                Next
                Me.OptionList = options
            End If


            Me.AllowApplyToAll = source.AllowApplyToAll
        End With


    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim warning = TryCast(obj, WarningMessageDTO)

        ' Any object that is not a warning falls back to base equality.
        If warning Is Nothing Then Return MyBase.Equals(obj)
        If Not MyBase.Equals(obj) Then Return False

        With DirectCast(warning, WarningMessageDTO)
            If .OptionList Is Nothing And Me.OptionList Is Nothing Then
                'do nothing
            ElseIf .OptionList Is Nothing And Me.OptionList IsNot Nothing Then
                Return False
            ElseIf .OptionList IsNot Nothing And Me.OptionList Is Nothing Then
                Return False
            Else
                ' The lists must have the same length and match pairwise in order, so options A, B
                ' against B, A are unequal.
                If .OptionList.Count <> Me.OptionList.Count Then
                    Return False
                End If
                Dim i As Integer = 0
                For Each warn In .OptionList
                    If Not warn.Equals(Me.OptionList(i)) Then
                        Return False
                    End If
                    i += 1
                Next
            End If

        End With
        Return True
    End Function

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameterless base constructor runs implicitly before CopyFrom fills the fields.
    ''' </summary>
    Public Sub New(warningMessageDTO As WarningMessageDTO)
        CopyFrom(warningMessageDTO)
    End Sub

    Sub New(id As String, description As String)
        MyBase.New(id, description)
    End Sub
End Class
