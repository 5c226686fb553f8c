' Carries one error message across a data contract boundary: an identifier, a description, a
' context, source ids and a parameter list. The copy constructor delegates to CopyFrom.
' DetailedDescription flattens the fields into multi-line text. Equals compares a chosen subset of
' fields instead of object identity.
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.prilelia.co.uk")> Public Class ErrorMessageDTO

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Writes the auto-property backing fields directly; every other field keeps its default, so
    ''' IdMappedOK and HasBeenHandled start as False.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal description As String)
        _Description = description
        _MessageId = id
    End Sub

    ''' <summary>
    ''' A null argument throws NullReferenceException inside CopyFrom's With block.
    ''' </summary>
    Public Sub New(ByVal errorMsgDTO As ErrorMessageDTO)
        CopyFrom(errorMsgDTO)
    End Sub

    <DataMember()> Public Property DtoType As String
    <DataMember()> Public Property Parameters() As String()
    <DataMember()> Public Property SourceId As Object
    <DataMember()> Public Property MessageId As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property Context As String
    <DataMember()> Public Property IdMappedOK As Boolean = False
    <DataMember()> Public Property HasBeenHandled As Boolean = False
    <DataMember()> Public Property Company As String
    <DataMember()> Public Property SourceId2 As Guid
    ''' <summary>
    ''' Has no DataMember attribute, so it is not serialized with the contract, although CopyFrom
    ''' still copies it.
    ''' </summary>
    Public Property SourceValidator As String

    ''' <summary>
    ''' Assigns field by field, and Parameters is copied by reference, so both objects share one
    ''' array. GroupBaseParameters and GroupMessageID are not copied.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As ErrorMessageDTO)
        With source
            Me._Description = .Description
            Me._MessageId = .MessageId
            Me._SourceId = .SourceId
            Me.SourceId2 = .SourceId2
            Me._DtoType = .DtoType
            Me.Context = .Context
            Me.Parameters = .Parameters
            Me.IdMappedOK = .IdMappedOK
            Me.HasBeenHandled = .HasBeenHandled
            Me.Company = .Company
            Me.SourceValidator = .SourceValidator
            Me.ErrorneousProperty = .ErrorneousProperty
        End With
    End Sub

    ''' <summary>
    ''' Writes one line per field, with all parameters on a single line and each one followed by a
    ''' colon. For example, Parameters {"A","B"} gives "Parameters:A:B:". A null or empty array
    ''' leaves out that line.
    ''' </summary>
    Public Function DetailedDescription() As String
        Dim detailedDescriptionBuilder As New Text.StringBuilder

        detailedDescriptionBuilder.AppendLine(String.Format("Error message:{0}", Me.Description))
        If Me.Parameters IsNot Nothing AndAlso Me.Parameters.Count > 0 Then
            Dim output As New Text.StringBuilder
            output.Append("Parameters:")

            For Each parameter As String In Me.Parameters
                output.Append(String.Format("{0}:", parameter))
            Next
            detailedDescriptionBuilder.AppendLine(output.ToString)
        End If
        detailedDescriptionBuilder.AppendLine(String.Format("Error id:{0}", Me.MessageId))
        detailedDescriptionBuilder.AppendLine(String.Format("Error source1:{0}", Me.SourceId))
        detailedDescriptionBuilder.AppendLine(String.Format("Error Context:{0}", Me.Context))
        detailedDescriptionBuilder.AppendLine(String.Format("Error source2:{0}", Me.SourceId2.ToString))
        Return detailedDescriptionBuilder.ToString
    End Function
    ''' <summary>
    ''' This holds the back end groups base parameters
    ''' </summary>
    ''' <remarks></remarks>
    Public Property GroupBaseParameters() As String()
    Public Property GroupMessageID As String

    ''' <summary>
    ''' For null or any non-ErrorMessageDTO argument, the Object.Equals fallback returns False.
    ''' Strings use VB's = operator, which treats Nothing and "" as equal. Parameters count only by
    ''' whether each side is null; their contents, SourceId, SourceId2 and ErrorneousProperty are
    ''' not compared.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim typedErrorMsgDTO As ErrorMessageDTO = TryCast(obj, ErrorMessageDTO)
        If typedErrorMsgDTO Is Nothing Then
            Return MyBase.Equals(obj)
        Else
            With typedErrorMsgDTO
                If Not .Description = Me.Description Then Return False
                If Not .MessageId = Me.MessageId Then Return False
                If Not ._DtoType = Me._DtoType Then Return False
                If Not .Context = Me.Context Then Return False
                If Not .HasBeenHandled = Me.HasBeenHandled Then Return False
                If Not .IdMappedOK = Me.IdMappedOK Then Return False
                If Not .Company = Me.Company Then Return False
                If ._Parameters Is Nothing And Me._Parameters IsNot Nothing Then Return False
                If ._Parameters IsNot Nothing And Me._Parameters Is Nothing Then Return False
            End With
            Return True
        End If
    End Function
    ''' <summary>
    ''' The property on which the error occurred
    ''' </summary>
    <DataMember()> Public Property ErrorneousProperty As String
End Class
