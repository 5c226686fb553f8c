' Serialisable root of a bill-of-materials tree: a company business DTO whose child collection is
' a header list. The list is made on first read with this object as its parent, and an assigned
' list is re-parented here, so generic code walking Children reaches the same headers.
Namespace BOM

    <System.Runtime.Serialization.DataContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Class BOMBaseDTO
        Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO

#Region "Properties"

        <System.Runtime.Serialization.DataMember()>
        <Prilelia.DTO.Base.Attributes.DTOField("BOM", Prilelia.DTO.Base.Attributes.SpecialProperties.ListPropertyAttribute)>
        Public Property BOMHeaderList As BOMHeaderList
            Get
                If _BOMHeaderList Is Nothing Then
                    _BOMHeaderList = New BOMHeaderList(Me)
                End If
                Return _BOMHeaderList
            End Get
            Set(value As BOMHeaderList)
                _BOMHeaderList = value
                ' Re-parenting keeps a list built elsewhere linked back to this root.
                _BOMHeaderList.SetParent(Me)
            End Set
        End Property
        Private _BOMHeaderList As BOMHeaderList

#End Region

        Public Overrides Property Children As Prilelia.DTO.Base.Core.IChildrenList
            Get
                Return BOMHeaderList
            End Get
            Set(value As Prilelia.DTO.Base.Core.IChildrenList)
                Throw New NotImplementedException()
            End Set
        End Property

    End Class

End Namespace
