' Data-contract types holding a module name and its list of range definitions, each made of string
' settings plus two integer colour values, shaped for System.Runtime.Serialization.
Namespace Prilelia.Excelerator.ExcelInterface
    <Global.System.Runtime.Serialization.DataContract()> _
    Public Class RangeDefinitionsDetail

        ''' <summary>
        ''' Starts the list empty so new instances can be appended to at once;
        ''' DataContractSerializer does not run this constructor, so after deserialization the list
        ''' is whatever the data held.
        ''' </summary>
        Public Sub New()
            RangeDefinitions = New List(Of RangeDefinition)
        End Sub

        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property RangeDefinitions As List(Of RangeDefinition)
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property ModuleName As String

    End Class

    <Global.System.Runtime.Serialization.DataContract()> _
    Public Class RangeDefinition

        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property Name As String
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property ReferTo As String
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property Format As String
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property Alignment As String
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property Formula1 As String
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property Type As String
        ''' <summary>
        ''' Both integer colour properties stay 0 when never assigned or absent from the serialized
        ''' data.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property RangeColour As Integer
        <Global.System.Runtime.Serialization.DataMember()> _
        Public Property AlterColour As Integer

    End Class
End Namespace
