''' <summary>
''' Header of a restriction set, built from auto-implemented properties. The copy constructor makes
''' a shallow copy, so the MetaDataType object is shared with the source rather than duplicated.
''' </summary>
<Serializable()> _
Public Class RVSHeaderDTO

    Public Property Id() As Integer
    Public Property Description() As String
    Public Property MetaDataType() As MetaDataTypeInterface
    Public Property Company() As String
    Public Property RVSAccessLevel() As RVSAccessLevel
    Public Property ParentDescription() As String
    Public Property ParentRvsid() As Integer
    Public Sub New()

    End Sub
    ''' <summary>
    ''' sourceHeader must not be Nothing, or the With block throws.
    ''' </summary>
    Public Sub New(ByVal sourceHeader As RVSHeaderDTO)
        With sourceHeader
            Id = .Id
            Description = .Description
            MetaDataType = .MetaDataType
            Company = .Company
            RVSAccessLevel = .RVSAccessLevel
            ParentRvsid = .ParentRvsid
            ParentDescription = .ParentDescription
        End With
    End Sub
End Class
