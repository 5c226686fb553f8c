' Abstract master record whose subclasses supply a Code and Reference, plus spare data fields that
' are always present.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

<DataContract(IsReference:=True)>
Public MustInherit Class MasterDTO
    Inherits ExtendedMainBusinessDTO
    Implements ISpareDataFields

    Private _spareData As SpareDataDTO

    <DataMember()> Public MustOverride Property Code As String
    <DataMember()> Public MustOverride Property Reference As String
    <DataMember()> <DTOField(SpecialProperties:=DTO.Base.Attributes.SpecialProperties.ChildObjectEvenIfEmpty)> Public Property SpareData As SpareDataDTO Implements ISpareDataFields.SpareData
        Get
            ' Created on first read, so SpareData never returns Nothing and callers and the
            ' serializer always get an object, even if Nothing was assigned.
            If _spareData Is Nothing Then _spareData = New SpareDataDTO
            Return _spareData
        End Get
        Set(value As SpareDataDTO)
            _spareData = Value
        End Set
    End Property

End Class
