' Builds a browse whose data, column metadata and selected-row lookups all come from delegates
' supplied by the caller. The non-generic class fixes the argument type to BrowseGetDataArgs and
' forwards its three constructors. The generic class stores the delegates and wraps each
' synchronous call in Task.Run to serve the asynchronous base members. At InitialiseViewModel it
' chooses the selected-data delegate: the fast one normally, or the all-ranges one plus a
' replacement selection handler when AreAllRangesMappedFunc reports unmapped ranges.
Imports Prilelia.Excelerator.[Shared].Interfaces
Imports Prilelia.Excelerator.[Shared].Forms
Imports Prilelia.Excelerator.[Shared].Mapping
Imports Prilelia.Excelerator.[Shared].BrowseCore

Namespace Prilelia.Excelerator.[Shared]



    Public Class BrowseMetadataFeedBased
        Inherits BrowseMetadataFeedBased(Of DTO.Base.Models.BrowseGetDataArgs)
        Public Sub New(getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
        End Sub

        Public Sub New(getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), getSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, settingsFileName)
        End Sub

        Public Sub New(getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), getFastSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), getAllSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), ifAllMethodToInvoke As Action(Of UI.ViewModels.BasicBrowseViewModel, Integer), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, settingsService, settingsFileName)
        End Sub


    End Class

    ''' <summary>
    ''' TDataArgs must derive from BrowseGetDataArgs and have a parameterless constructor, and the
    ''' data delegate receives arguments cast to it.
    ''' </summary>
    Public Class BrowseMetadataFeedBased(Of TDataArgs As {DTO.Base.Models.BrowseGetDataArgs, New})
        Inherits BrowseExceleratorBase

        Protected _metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata))
        Protected _getDataFunc As Func(Of TDataArgs, List(Of Object))
        ''' <summary>
        ''' Supplied at construction, this becomes _getSelectedDataFunc unless InitialiseViewModel
        ''' swaps in _getAllSelDataFunc.
        ''' </summary>
        Private _getFastSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object))
        Protected _getSelectedDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object))
        Protected _getAllSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object))
        Private _ifAllMethodToInvoke As Action(Of UI.ViewModels.BasicBrowseViewModel, Integer)

        ''' <summary>
        ''' Has to be assigned before InitialiseViewModel runs to take effect; while it is Nothing,
        ''' the fast delegate is always used.
        ''' </summary>
        Public Property AreAllRangesMappedFunc As Func(Of Boolean)

        ''' <summary>
        ''' Chains to the basic constructor for the null checks, then stores the fast, all-ranges
        ''' and handler delegates.
        ''' </summary>
        Public Sub New(getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), getFastSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), getAllSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), ifAllMethodToInvoke As Action(Of UI.ViewModels.BasicBrowseViewModel, Integer), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            Me.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
            Me._getFastSelDataFunc = getFastSelDataFunc
            Me._getAllSelDataFunc = getAllSelDataFunc
            Me._ifAllMethodToInvoke = ifAllMethodToInvoke
        End Sub
        Public Sub New(getDataFunc As Func(Of TDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            MyBase.New(settingsService, settingsFileName)
            ' Throws ArgumentNullException during construction if either required delegate is
            ' Nothing, while the selection delegates may be Nothing.
            Me._metadataFunc = CType(If(metadataFunc, CSharpImpl.__Throw(Of Object)(New ArgumentNullException(NameOf(metadataFunc)))), Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)))
            Me._getDataFunc = CType(If(getDataFunc, CSharpImpl.__Throw(Of Object)(New ArgumentNullException(NameOf(getDataFunc)))), Func(Of TDataArgs, List(Of Object)))
            IsDownload = False
        End Sub

        Public Sub New(getDataFunc As Func(Of TDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), getSelDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)), settingsService As DTO.Base.Interfaces.ISettingsService, settingsFileName As String)
            MyBase.New(settingsService, settingsFileName)
            Me._metadataFunc = CType(If(metadataFunc, CSharpImpl.__Throw(Of Object)(New ArgumentNullException(NameOf(metadataFunc)))), Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)))
            Me._getDataFunc = CType(If(getDataFunc, CSharpImpl.__Throw(Of Object)(New ArgumentNullException(NameOf(getDataFunc)))), Func(Of TDataArgs, List(Of Object)))
            ' This overload's selection delegate serves as the fast one, and no all-ranges
            ' delegate is stored.
            Me._getFastSelDataFunc = getSelDataFunc
            IsDownload = False
        End Sub

        Protected Overrides ReadOnly Property RemoveOnSelected As Boolean = True

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()
            ' Relies on the base having created a view model of type PrileliaBaseFormViewModel,
            ' since the cast fails otherwise.
            CType(_viewModel, Wpf.ViewModels.PrileliaBaseFormViewModel).Caption = Me.Caption


            ' Recomputed on every initialisation, so a change in the mapping state is picked up.
            Me._getSelectedDataFunc = Me._getFastSelDataFunc
            If Me.AreAllRangesMappedFunc IsNot Nothing Then
                If Not AreAllRangesMappedFunc.Invoke Then  ' this will PREVENT pressing of the fast selection button
                    ' Unmapped ranges route the selection through the all-ranges delegate and the
                    ' caller's handler.
                    Me._getSelectedDataFunc = Me._getAllSelDataFunc
                    Me._viewModel.AlwaysGetSelectedData = True
                    Me.OnSelectedMethodToInvoke = Me._ifAllMethodToInvoke
                End If
            End If
        End Sub

        Protected Overrides ReadOnly Property GetSourceData As Func(Of DTO.Base.Models.BrowseGetDataArgs, Task(Of List(Of Object)))
            Get
                Return Function(args As DTO.Base.Models.BrowseGetDataArgs)
                           ' The args passed in must really be TDataArgs, or the cast throws
                           ' InvalidCastException inside the task.
                           Return Task.Run(Function() Me._getDataFunc(CType(args, TDataArgs)))
                       End Function
            End Get
        End Property

        Protected Overrides Function PrimaryColumnValue(ByVal dto As Object) As String
            ' Each row must be a non-empty enumerable, and the text of its first element is the
            ' primary value.
            Return CType(dto, IEnumerable).Cast(Of Object).ElementAtOrDefault(0).ToString
        End Function

        Protected Overrides Function InternalGetAvailableFields(ByVal serviceArgs As DTO.Base.Models.BrowseServiceArgs) As Task(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata))
            Return Task.Run(Function()
                                ' The metadata delegate runs on a worker thread, and serviceArgs
                                ' is not passed to it.
                                Return Me._metadataFunc.Invoke
                            End Function)
        End Function

        Protected Overrides ReadOnly Property GetSelectedDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, Task(Of List(Of Object)))
            Get
                Return Function(args As DTO.Base.Models.BrowseGetDataArgs)
                           Return Task.Run(Function()
                                               ' Checked when the task runs rather than when the
                                               ' property is read, so a missing delegate shows up
                                               ' as a faulted task.
                                               If Me._getSelectedDataFunc Is Nothing Then
                                                   Throw New Exception("GetselectDataFunc is nothing")
                                               Else
                                                   Return Me._getSelectedDataFunc.Invoke(args)
                                               End If
                                           End Function)

                       End Function
            End Get
        End Property
    End Class

End Namespace
