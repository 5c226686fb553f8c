' Serializable pair of a field name and its string value.
Imports System.Runtime.Serialization
<DataContract()>
Public Class FieldValue

    <DataMember()> Public Property Field() As String

    <DataMember()> Public Property Value() As String

    ''' <summary>
    ''' The parameterless form sets both parts to empty strings rather than Nothing.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty, String.Empty)
    End Sub
    Public Sub New(field As String, value As String)
        Me.Field = field
        Me.Value = value
    End Sub

End Class
