' Holds one contact's name, position and telephone, with labels and lengths from DTOField, and
' exposes ArrayOffset for IArrayElement.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization

Public Class ContactDTO
    Implements IArrayElement

    <DataMember()>
    <DTOField("Name", 20)>
    Public Property Name As String

    <DataMember()>
    <DTOField("Position", 30)>
    Public Property Position As String

    <DataMember()>
    <DTOField("Telephone", 20)>
    Public Property Telephone As String

    Public Property ArrayOffset As Integer Implements IArrayElement.ArrayOffset

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets all four properties at once; the empty constructor leaves the strings Nothing and
    ''' ArrayOffset zero.
    ''' </summary>
    Public Sub New(name As String, position As String, telephone As String, arrayOffset As Integer)

        Me.Name = name
        Me.Position = position
        Me.Telephone = telephone
        Me.ArrayOffset = arrayOffset
    End Sub
End Class
