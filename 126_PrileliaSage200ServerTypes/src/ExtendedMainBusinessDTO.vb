' Abstract company record that adds a live Sage object and its lock, plugin objects, an optional
' unique reference number and external-id settings.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes
<DataContract(IsReference:=True)>
Public MustInherit Class ExtendedMainBusinessDTO
    Inherits CompanyBusinessDTO
    Implements ISageObject, IPluginSageObjects, IExternalObjectDetails

    ''' <summary>
    ''' SageObject, SageActiveLock and IsDirty lack DataMember, so the DataContract serializer
    ''' leaves them out.
    ''' </summary>
    Public Property SageObject As Object Implements ISageObject.SageObject
    Public Property SageActiveLock As Object Implements ISageObject.SageActiveLock
    Public Property IsDirty As Boolean


    <DataMember()> <DTOField("Unique reference number")> Public Property URN As Long?
    <IgnoreDataMember()> Public Property PluginSageObjects As List(Of Object) Implements IPluginSageObjects.PluginSageObjects
    <DataMember> Public Property ExternalIDFieldName As String Implements IExternalObjectDetails.ExternalIDFieldName
    <DataMember> Public Property CanOverWrite As Boolean Implements IExternalObjectDetails.CanOverWrite
End Class
