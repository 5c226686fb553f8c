' Wraps a single settlement category value for serialization.
Imports Prilelia.DTO.Base.Attributes
Imports System.Xml.Serialization

Public Class SettCategoryDTO
#Region "Prilelia Defined Declarations"

    Private _settlementCategory As String

#End Region

#Region "Public Declarations"

    ''' <summary>
    ''' With IsNullable set to False, XmlSerializer leaves the element out when the value is Nothing
    ''' instead of writing it as nil.
    ''' </summary>
    <DTOField("SettlementCategory", 2)> _
    <XmlElement(IsNullable:=False)> Public Property SettlementCategory() As String
        Get
            Return Me._settlementCategory
        End Get

        Set(ByVal Value As String)

            Me._settlementCategory = Value
        End Set
    End Property

#End Region
End Class
