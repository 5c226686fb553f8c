' Describes one data grid column as a serializable contract: its name, data type, scale, mandatory
' flag, display order, width, binding, alignment and visibility. The two-argument constructor
' builds a plain text column with zero scale that is not mandatory.
Imports System.Runtime.Serialization
Namespace MetaData
''' <summary>
''' Holds meta data for column on datagrid
''' </summary>
<DataContract>
Public Class BrowseMetadata
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Leaves FriendlyName, Category and BoundProperty null. The property initializers still give
    ''' DisplayOrder 200, a star width type, left alignment and not hidden.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal datatype As String,
                   ByVal scale As Integer, ByVal isMandatory As Boolean)
        MyBase.New()
        Me.Name = name
        Me.Scale = scale
        Me.IsMandatory = isMandatory
        Me.DataType = datatype
    End Sub

    Public Sub New(ByVal name As String, ByVal friendlyName As String)
        MyBase.New()
        Me.Name = name
        Me.Scale = 0
        Me.IsMandatory = False
        Me.DataType = "String"
        Me.FriendlyName = friendlyName
    End Sub

    <DataMember> Public Property Name() As String
    <DataMember> Public Property DataType() As String
    <DataMember> Public Property Scale() As Integer
    <DataMember> Public Property IsMandatory() As Boolean
    ''' <summary>
    ''' These initializers run only on construction. DataContractSerializer skips constructors, so a
    ''' deserialized instance that lacks these members gets zero values for them instead.
    ''' </summary>
    <DataMember> Public Property DisplayOrder As Integer = 200
    <DataMember> Public Property Category() As String
    <DataMember> Public Property AllowFilter() As Boolean
    <DataMember> Public Property IsDatabaseColumn() As Boolean
    <DataMember> Public Property FriendlyName() As String
    <DataMember> Public Property ColumnWidthType() As DataGridUnitType = DataGridUnitType.Star
    <DataMember> Public Property ColumnWidth() As Integer = 0
    <DataMember> Public Property BoundProperty() As String
    <DataMember> Public Property Alignment() As HorizontalAlignment = HorizontalAlignment.Left
    <DataMember> Public Property Hidden() As Boolean = False

End Class
End Namespace
