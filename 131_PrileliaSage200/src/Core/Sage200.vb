' Supplies the Sage 200 server layer with three helpers: custom-field descriptions read from
' ObjectStore metadata, version and online facts about the running Sage application, and a CRM web
' service handle that is logged off on dispose. Custom field lists are built once per runtime type
' name and cached. Each caller gets fresh copies stamped with its own parent type. Version and
' online checks reach the SageApplication object by late binding, so it must be assigned before
' they are called.
Imports System.Reflection
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Types

Namespace Core

    Public Class CustomFieldsProvider
        Implements ICustomFieldsProvider

        ''' <summary>
        ''' Keyed by the short runtime type name of the Sage object. Each value is the master list,
        ''' whose DTOType is the parentType of the first request for that type, so it is only handed
        ''' out through CopyCustomFiledList.
        ''' </summary>
        Private ReadOnly _customFieldList As New Dictionary(Of String, CustomFields)()

        Public Function GetCustomFields(sageObject As Object,
            parentType As String) As CustomFields Implements ICustomFieldsProvider.GetCustomFields

            ' Objects without ObjectStore metadata, including Nothing, yield an empty list rather
            ' than an error.
            Dim metaDataObject = TryCast(sageObject, IMetaDataObject)
            If metaDataObject Is Nothing Then
                Return New CustomFields()
            End If

            Return Me.InternalGetCustomFields(metaDataObject,
                parentType)
        End Function

        Public Function GetCustomFields(sageObject As Object) As CustomFields Implements ICustomFieldsProvider.GetCustomFields
            Return Me.GetCustomFields(sageObject, String.Empty)
        End Function

        Public Function GetCustomFields(sageObjects As List(Of Object),
            parentType As String) As CustomFields Implements ICustomFieldsProvider.GetCustomFields
            ' Results are concatenated in list order. An empty list gives an empty result, and two
            ' objects of the same type contribute duplicate entries.
            Dim result = New CustomFields()
            For Each sageObject In sageObjects
                result.AddRange(Me.GetCustomFields(sageObject,
                    parentType))
            Next

            Return result
        End Function

        Private Function InternalGetCustomFields(metaDataObject As IMetaDataObject,
            parentType As String) As CustomFields
            Dim result = New CustomFields()
            Dim sageType = metaDataObject.GetType() _
                .Name
            ' A cache hit skips reading metadata. On a miss, only add-in fields with a blank
            ' AddInRelationField become DTOs, and IsRequired is the inverse of IsNullable. For
            ' example, a non-nullable field of Precision 50 becomes Length "50" with IsRequired
            ' True.
            If Me._customFieldList.ContainsKey(sageType) Then
                Return Me.CopyCustomFiledList(parentType,
                    sageType)
            End If
            ' Field.MaxLength returns 0 all the time, so Precision is used as the value for Length.
            ' For a Text database field, the max length is defined by a field with Type = Text, Precision = max length of this field.
            result.AddRange(metaDataObject.Fields.Where(Function(f) f.IsAddInField AndAlso String.IsNullOrWhiteSpace(DirectCast(f, Sage.ObjectStore.Field).AddInRelationField)) _
                .Select(Function(f) New CustomFieldDTO With {
                    .DTOType = parentType,
                    .DataType = Me.GetPropertyType(DirectCast(f, Sage.ObjectStore.Field).DbType),
                    .Description = DirectCast(f, Sage.ObjectStore.Field).Description,
                    .IsRequired = Not DirectCast(f, Sage.ObjectStore.Field).IsNullable,
                    .Length = CStr(DirectCast(f, Sage.ObjectStore.Field).Precision),
                    .Name = DirectCast(f, Sage.ObjectStore.Field).Name,
                    .Value = DirectCast(f, Sage.ObjectStore.Field).DefaultValue,
                    .PartOf = PartOf.Both
                }))

            ' The master list is stored before copying so later calls for this type hit the cache.
            ' The ContainsKey check above keeps Add from meeting an existing key.
            Me._customFieldList.Add(sageType, result)

            Return Me.CopyCustomFiledList(parentType,
                sageType)
        End Function

        Private Function CopyCustomFiledList(parentType As String,
            sageType As String) As CustomFields
            ' Each field is copied into a new DTO so callers can change what they receive without
            ' touching the cached list. DTOType is overwritten with the caller's parent type.
            Dim fieldsCopy = New CustomFields()
            For Each field In Me._customFieldList(sageType)
                Dim fieldCopy = New CustomFieldDTO()
                fieldCopy.Copy(field)
                fieldCopy.DTOType = parentType
                fieldsCopy.Add(fieldCopy)
            Next

            Return fieldsCopy
        End Function

        Private Function GetPropertyType(item As DbType) As String
            ' Int16, Int32 and Int64 all give "Int32", and the four date kinds give "DateTime".
            ' Anything unlisted, such as Guid, falls back to "String".
            Select Case item
                Case DbType.Boolean
                    Return GetType(Boolean) _
                        .Name
                Case DbType.Int16, DbType.Int32, DbType.Int64
                    Return GetType(Integer) _
                        .Name
                Case DbType.Decimal
                    Return GetType(Decimal) _
                        .Name
                Case DbType.Date, DbType.DateTime, DbType.DateTime2, DbType.DateTimeOffset
                    Return GetType(DateTime) _
                        .Name
                Case Else
                    Return GetType(String) _
                        .Name
            End Select
        End Function
    End Class

    Public Class SageDetailsProvider
        Implements Prilelia.Sage200.Types.Interfaces.ISageDetailsProvider

        Public Sub New()
        End Sub

        Public Property SageApplication As Object

        Public Property SessionContext As ISessionContext

        Public Property Logger As Prilelia.Logging.ILog

        Public Function IsSage2013AndHigher() As Boolean Implements Prilelia.Sage200.Types.Interfaces.ISageDetailsProvider.IsSage2013AndHigher
            ' A major version of 17 or above counts as true: 16 gives False and 17 gives True.
            Return Me.SageApplication.Application.VersionMajor >= 17
        End Function

        Public Function SageVersion() As Integer Implements Prilelia.Sage200.Types.Interfaces.ISageDetailsProvider.SageVersion
            Return Me.SageApplication.Application.VersionMajor
        End Function

        Public Function SageBuildVersion() As Integer Implements Prilelia.Sage200.Types.Interfaces.ISageDetailsProvider.SageBuildVersion
            Return Me.SageApplication.Application.Versionbuild
        End Function

        Private _isSageOnline As Boolean?
        Public Function IsSageOnline() As Boolean Implements Prilelia.Sage200.Types.Interfaces.ISageDetailsProvider.IsSageOnline
            Try
                If _isSageOnline.HasValue Then
                    Return _isSageOnline.Value
                End If

                ' Versions 16 and below are never treated as online, so the reflection lookup is
                ' skipped for them.
                If SageVersion() <= 16 Then
                    _isSageOnline = False
                Else
                    ' Searches the ObjectStore assembly for a type named ClientPortal and reads
                    ' the late-bound IsActive of its static Portal property. If the type is
                    ' absent, the result is offline.
                    Dim connectionTypes = GetType(Sage.ObjectStore.Connection).Assembly.GetTypes()
                    Dim portalType = connectionTypes.FirstOrDefault(Function(t) t.Name = "ClientPortal")
                    If portalType IsNot Nothing Then
                        _isSageOnline = portalType.GetProperty("Portal", BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing, Nothing).IsActive
                    Else
                        _isSageOnline = False
                    End If

                End If
                Return _isSageOnline.Value
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class ServiceInstanceProvider
        Implements IServiceInstanceProvider

        Private _crmServiceProvider As CrmServiceProvider
        Private _disposedValue As Boolean

        Friend Sub New(crmServiceProvider As CrmServiceProvider)
            Me._crmServiceProvider = crmServiceProvider
        End Sub

        Public Function GetInstance() As CrmService.WebService Implements IServiceInstanceProvider.GetInstance
            Return Me._crmServiceProvider.Service
        End Function

        ''' <summary>
        ''' Logs off only when called from Dispose while the provider is still connected. The flag
        ''' is set in every case, so repeat calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    If Me._crmServiceProvider.IsConnected Then
                        Me._crmServiceProvider.Logoff()
                    End If
                End If
            End If

            Me._disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
        End Sub
    End Class
End Namespace
