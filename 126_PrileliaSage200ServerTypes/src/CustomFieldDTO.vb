' Serializable definition of one custom field (its name, type, length, whether it is required and
' which record it belongs to), plus its value.
Imports System.Runtime.Serialization


<DataContract>
Public Class CustomFieldDTO


    ''' <summary>
    ''' Copies every definition property from source but not Value, so the target keeps its own
    ''' value; a Nothing source throws on the first read.
    ''' </summary>
    Public Overridable Sub Copy(source As CustomFieldDTO)
        With source
            Name = .Name
            Description = .Description
            DataType = .DataType
            Length = .Length
            IsRequired = .IsRequired
            PartOf = .PartOf
            DTOType = .DTOType
            SageType = .SageType
            BusinessDTOName = .BusinessDTOName
        End With
    End Sub

    <DataMember>
    Public Property BusinessDTOName As String

    <DataMember>
    Public Property Name As String

    <DataMember>
    Public Property Description As String

    <DataMember>
    Public Property DataType As String

    <DataMember>
    Public Property Length As Int16

    <DataMember>
    Public Property Value As Object

    <DataMember>
    Public Property IsRequired As Boolean

    <DataMember>
    Public Property PartOf() As PartOf

    <DataMember>
    Public Property DTOType As String

    <DataMember>
    Public Property SageType As String

End Class
