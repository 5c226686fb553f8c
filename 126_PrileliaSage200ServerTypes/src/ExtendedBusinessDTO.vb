' Serializable business record extended with its live Sage object, plugin objects, custom fields
' and per-record options. The Sage object, its lock and the plugin objects are marked to be
' skipped by serialization, so after a round trip they are Nothing. Custom fields, options and
' external-id settings travel with the record.
Imports Prilelia.DTO.Base 
Imports System.Runtime.Serialization

<DataContract(IsReference:=True)>
Public Class ExtendedBusinessDTO
    Inherits BusinessDTO
    Implements Interfaces.ISageObject, Interfaces.IPluginSageObjects, Interfaces.IDtoOptions, Interfaces.IExternalObjectDetails

    Private _customFieldDTOList As CustomFields

    <IgnoreDataMember()> Public Property SageObject As Object Implements Interfaces.ISageObject.SageObject
    <IgnoreDataMember()> Public Property SageActiveLock As Object Implements Interfaces.ISageObject.SageActiveLock
    ''' <summary>
    ''' Has no DataMember, so with DataContract in use it is not serialized.
    ''' </summary>
    Public Property IsDirty As Boolean

    <DataMember> Public Property CustomFieldList As CustomFields
        Get
            ' Created lazily, so reading the list never gives Nothing, even after deserialization
            ' skipped it or a caller set it to Nothing.
            If _customFieldDTOList Is Nothing Then _customFieldDTOList = New CustomFields
            Return _customFieldDTOList
        End Get
        Set(value As CustomFields)
            _customFieldDTOList = value
        End Set
    End Property
    <DataMember()> Public Property Id As Long
    <IgnoreDataMember()> Public Property PluginSageObjects As List(Of Object) Implements Interfaces.IPluginSageObjects.PluginSageObjects
    <DataMember()> Public Property ActionIfNoValidLines As Interfaces.NoValidLinesAction Implements Interfaces.IDtoOptions.ActionIfNoValidLines
    <DataMember()> Public Property IsIgnored As Boolean Implements Interfaces.IDtoOptions.IsIgnored
    <DataMember()> Public Property IgnoreZeroValue As Boolean Implements Interfaces.IDtoOptions.IgnoreZeroValue
    <DataMember()> Public Property ExternalIDFieldName As String Implements Interfaces.IExternalObjectDetails.ExternalIDFieldName
    <DataMember()> Public Property CanOverWrite As Boolean Implements Interfaces.IExternalObjectDetails.CanOverWrite
End Class
