' Provides the shared base for DAOs that read Sage ObjectStore data: lazily resolved services,
' optional progress reporting and a paged reader for large view collections. The version provider
' and module access check are taken from InstancesManager on first use, so the API's
' RegisterInstances must have run first unless a setter injected them. ProcessLargeDataSet walks
' the views a page at a time and turns each row into a field list through a result-set function.
' It then either keeps the rows in read order or places them at the positions of a requested code
' list. Subclasses must override GetKey before using it, and may override MappingFunction to
' convert field values.
Imports System.Collections.Concurrent
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Server.Utility
Imports Sage.ObjectStore.Builder
Imports Prilelia.DTO.Base.Models

Namespace Prilelia.Sage200.Server.Core

    Public MustInherit Class SageSDAOBase
        Implements ISageBaseDAO

        Private _sageVersionProvider As ISageVersionProvider

        ''' <summary>
        ''' Resolved once and cached; a value set through the setter skips the lookup.
        ''' </summary>
        Public Property SageVersionProvider As ISageVersionProvider Implements ISageBaseDAO.SageVersionProvider
            Get
                If _sageVersionProvider Is Nothing Then
                    _sageVersionProvider = InstancesManager.Resolve(Of ISageVersionProvider)("ISageVersionProvider")
                End If
                Return _sageVersionProvider
            End Get
            Set(ByVal value As ISageVersionProvider)
                _sageVersionProvider = value
            End Set
        End Property

        Private _moduleAccessCheck As IModuleAccessCheck

        Public Property ModuleAccessCheck As IModuleAccessCheck Implements ISageBaseDAO.ModuleAccessCheck
            Get
                If _moduleAccessCheck Is Nothing Then
                    _moduleAccessCheck = InstancesManager.Resolve(Of IModuleAccessCheck)("IModuleAccessCheck")
                End If
                Return _moduleAccessCheck
            End Get
            Set(ByVal value As IModuleAccessCheck)
                _moduleAccessCheck = value
            End Set
        End Property

        ''' <summary>
        ''' Looked up under the ServerAPI key on every access, with no caching.
        ''' </summary>
        Public ReadOnly Property ServerAPI() As BusinessServerAPI Implements ISageBaseDAO.ServerAPI
            Get
                Return InstancesManager.Resolve(Of BusinessServerAPI)("ServerAPI")
            End Get
        End Property

        Public Overridable Sub Reset() Implements IReset.Reset

        End Sub

        Public Property ProgressPublisher As IProgressPublisher Implements ISageBaseDAO.ProgressPublisher

        ''' <summary>
        ''' For example, code "ABC" with 500 records gives "Reading ABC. 500 records read".
        ''' </summary>
        Protected Overridable Sub PublishMessage(ByVal numberRead As Integer, ByVal code As String)

            PublishMessage(String.Format("Reading {0}. {1} records read", code, numberRead))

        End Sub


        ''' <summary>
        ''' With no publisher assigned, messages are silently dropped, so DAOs run the same with or
        ''' without a listener.
        ''' </summary>
        Protected Overridable Sub PublishMessage(ByVal message As String)
            If ProgressPublisher IsNot Nothing Then
                ProgressPublisher.ProgressMessage(message)
            End If
        End Sub

        Protected Overridable Sub HideProgress()
            If ProgressPublisher IsNot Nothing Then
                ProgressPublisher.HideProgress()
            End If
        End Sub

        ''' <summary>
        ''' Browse overload: DefaultCreateResultSet builds each row from the requested fields, and
        ''' the first field's text is the value matched against the requested codes. When codes are
        ''' given, the key field must therefore be requested first.
        ''' </summary>
        Protected Function ProcessLargeDataSet(ByVal dataArgs As BrowseGetDataArgs,
                                               ByVal views As Sage.Common.DataAccess.ViewCollection,
                                               ByVal keyFilter As Sage.ObjectStore.Filter) _
                                               As List(Of Object)

            Dim rtn As List(Of Object)

            rtn = ProcessLargeDataSet(dataArgs, views, keyFilter,
                                      AddressOf DefaultCreateResultSet,
                                      Function(list) list(0).ToString(),
                                      dataArgs.GetTheseFields(),
                                      dataArgs.GetTheseCodes)
            Return rtn

        End Function


        ''' <summary>
        ''' Reads the views page by page and returns one field list per row, either in read order or
        ''' aligned to codeList. The views collection is disposed in every case, so callers must not
        ''' use it afterwards.
        ''' </summary>
        Protected Function ProcessLargeDataSet(dataArgs As TaskServiceArgs,
                                               views As Sage.ObjectStore.PersistentObjectCollection,
                                               keyFilter As Sage.ObjectStore.Filter,
                                               CreateResultSetFunc As Func(Of Object, List(Of String), List(Of Object)),
                                               FieldToMatch As Func(Of List(Of Object), String),
                                               fieldsToReturn As List(Of String),
                                               codeList As List(Of Object)) As List(Of Object)
            Dim enumop As Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation

            Dim needOrder As Boolean
            Dim keepGoing As Boolean
            Dim orderedResults() As Object
            Dim unOrderedResults As List(Of Object)
            Dim rtn As List(Of Object)


            unOrderedResults = New List(Of Object)

            ' A non-empty codeList switches to ordered output with one slot per code; a slot whose
            ' code matches no row stays Nothing in the result.
            needOrder = codeList IsNot Nothing AndAlso codeList.Count > 0

            orderedResults = Nothing
            If needOrder Then
                ReDim orderedResults(codeList.Count - 1)
            End If

            ' Page size handed to the large data set operation.
            Dim pageSize As Integer = 1000

            enumop = Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation.Op(views,
                                                                                         keyFilter,
                                                                                         AddressOf GetKey,
                                                                                         pageSize,
                                                                                         Function(view)

                                                                                             ' Cancellation is checked per row, and the current
                                                                                             ' row is still processed. The lambda captures the
                                                                                             ' enumop variable, so this sets Cancel on the
                                                                                             ' operation assigned above, and WasCancelled tells
                                                                                             ' the caller the list may be partial.
                                                                                             If dataArgs.Token.IsCancellationRequested Then
                                                                                                 enumop.Cancel = True
                                                                                                 dataArgs.WasCancelled = True
                                                                                             End If

                                                                                             Dim viewOut As List(Of Object)

                                                                                             viewOut = CreateResultSetFunc.Invoke(view, fieldsToReturn)
                                                                                             If needOrder Then
                                                                                                 Dim value As String
                                                                                                 Dim pos As Integer
                                                                                                 Dim added As Boolean

                                                                                                 value = FieldToMatch.Invoke(viewOut)
                                                                                                 pos = 0
                                                                                                 added = False

                                                                                                 ' Fills every slot whose code equals the row's
                                                                                                 ' value, so duplicate codes share one row. For codes
                                                                                                 ' A, B, A and value A, IndexOf finds 0, then
                                                                                                 ' searching from 1 finds 2, then searching from 3
                                                                                                 ' returns -1 and the loop stops.
                                                                                                 While pos >= 0
                                                                                                     pos = codeList.IndexOf(value, pos)
                                                                                                     If pos >= 0 Then
                                                                                                         orderedResults(pos) = viewOut
                                                                                                         added = True
                                                                                                         pos += 1
                                                                                                     End If
                                                                                                 End While

                                                                                                 ' A row whose value is not among the requested codes
                                                                                                 ' aborts the whole read, and the Finally block still
                                                                                                 ' disposes the views.
                                                                                                 If Not added Then
                                                                                                     Throw New Exception("Browse sort mapping code to result failed!")
                                                                                                 End If
                                                                                             Else
                                                                                                 unOrderedResults.Add(viewOut)
                                                                                             End If


                                                                                             Return 0


                                                                                         End Function)
            ' Rows are gathered while Evaluate runs; disposing in Finally releases the views even
            ' when the callback throws.
            Try
                enumop.Evaluate()
            Finally
                views.Dispose()
            End Try


            If needOrder Then
                ' Converting the array to a list keeps each slot's position, including Nothing
                ' entries for unmatched codes.
                rtn = orderedResults.ToList
            Else
                rtn = unOrderedResults
            End If
            Return rtn

        End Function

        ''' <summary>
        ''' Supplies the paging key for each view. The base version throws, so any DAO that calls
        ''' ProcessLargeDataSet must override it.
        ''' </summary>
        Protected Overridable Function GetKey(view As Object) As Object
            Throw New NotImplementedException
        End Function


        ''' <summary>
        ''' Result index i holds the value of fields(i). ReDim takes an upper bound, so
        ''' fields.Count - 1 gives one entry per requested field. Requested fields absent
        ''' from the view also stay Nothing. If a name is requested twice, only its first index is
        ''' filled.
        ''' </summary>
        Protected Function DefaultCreateResultSet(view As Object,
                                                  fields As List(Of String)) As List(Of Object)
            Dim mdo As Sage.ObjectStore.MetaDataObject
            Dim unboundFields As Object()

            ' Implicit conversion: the view must be a MetaDataObject, or this assignment throws.
            mdo = view
            ' For fields {"Code","Name"} this makes two slots, so a view holding Name and Balance
            ' yields {Nothing, the Name value}.
            ReDim unboundFields(fields.Count - 1)

            For Each fld As Sage.ObjectStore.Field In mdo.Fields
                Dim pos As Integer

                pos = fields.FindIndex(Function(x) x = CType(fld, Sage.ObjectStore.Builder.Field).Name)
                If pos >= 0 Then
                    unboundFields(pos) = MappingFunction(fld, mdo)
                End If
            Next

            ' The view is disposed once its values are copied out, so the caller cannot read it
            ' again.
            mdo.Dispose()
            Return unboundFields.ToList

        End Function


        ''' <summary>
        ''' Hook for converting each field's value before it is stored; the default returns the raw
        ''' value read from the view.
        ''' </summary>
        Protected Overridable Function MappingFunction(fld As Sage.ObjectStore.Field,
                                                       view As Sage.ObjectStore.MetaDataObject) As Object

            Return fld.GetValueFromField(view)

        End Function


    End Class

End Namespace
