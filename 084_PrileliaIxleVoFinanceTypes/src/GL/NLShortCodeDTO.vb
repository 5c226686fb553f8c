Imports System.Runtime.Serialization
Imports System.Collections.Generic

Namespace GL

    ''' <summary>
    ''' A short code with the nominal codes it is split across.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NLShortCodeDTO

        ''' <summary>
        ''' ShortCode (GL_CONTROL.SHORT_CODE )
        ''' </summary>
        ''' <remarks> GL_CONTROL.SHORT_CODE( nvarchar(4) NOT NULL )</remarks>
        <DataMember()>
        Public Property ShortCode As String

        ''' <summary>
        ''' Description ( GL_CONTROL.DESCRIPTION )
        ''' </summary>
        ''' <remarks>GL_CONTROL.DESCRIPTION ( nvarchar(30) NOT NULL )</remarks>
        <DataMember()>
        Public Property Description As String


        ''' <summary>
        ''' Nominal Codes list
        ''' </summary>
        <DataMember(Name:="NominalCodeList")>
        Private _nominalCodeList As List(Of NLShortCodeDetailDTO)

        ''' <summary>
        ''' Built on first read, so it is never Nothing, even when deserialization left the field
        ''' unset.
        ''' </summary>
        Public ReadOnly Property NominalCodeList As List(Of NLShortCodeDetailDTO)
            Get
                If _nominalCodeList Is Nothing Then _nominalCodeList = New List(Of NLShortCodeDetailDTO)()
                Return _nominalCodeList
            End Get
        End Property

    End Class

End Namespace
