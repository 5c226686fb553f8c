' Carries one bill-of-materials component line, plus the typed list that holds such lines under a
' header. Each line keeps a back-reference to its header, which must be assigned by the caller,
' and the list constructor records the header as the list's parent. Most properties are data
' members tagged with a DTOField label, many strings with a numeric argument too. The header
' reference and LineType have no DataMember attribute, so the data contract serializer leaves them
' out.
#Region "Imports"

Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Conn
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Data.GL
Imports Prilelia.DTO.Base.Attributes

#End Region

Namespace BOM

    ''' <summary>
    ''' Shares the contract namespace used by BOMBaseDTO and BOMDetailList, so serialized names
    ''' match across the BOM types.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Class BOMDetailDTO
        Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Back-reference to the owning header; reading it before assignment throws instead of
        ''' returning Nothing, so a missing link shows up at the point of use. Not a data member, so
        ''' a deserialized detail needs it set again.
        ''' </summary>
        Public Property BOMHeaderDTO As BOMHeaderDTO
            Get
                If _BOMHeaderDTO Is Nothing Then
                    Throw New Exception("BOMDetailDTO BOMHeaderDTO not initialised")
                End If
                Return _BOMHeaderDTO
            End Get
            Set(value As BOMHeaderDTO)
                _BOMHeaderDTO = value
            End Set
        End Property
        Private _BOMHeaderDTO As BOMHeaderDTO

#End Region

#Region "Properties"
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Warehouse", 2)> Public Property ComponentWarehouse As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Code", 20)> Public Property ComponentCode As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Assembly Warehouse", 2)> Public Property AssemblyWarehouse As String
        ''' <summary>
        ''' Without a DataMember attribute it is not serialized and comes back at its default enum
        ''' value after deserialization.
        ''' </summary>
        Public Property LineType As EnumLineType
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Bkflush Indicator", 1)> Public Property BkflushIndicator As String
        ''' <summary>
        ''' Numeric fields are nullable so an unset value stays distinct from zero; their DTOField
        ''' attributes carry only a label.
        ''' </summary>
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Circuit Number")> Public Property CircuitNumber As Integer?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Drawing Number", 3)> Public Property DrawingNumber As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Drawing Number")> Public Property IssueFactor As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Percentage BOM")> Public Property PercentageBOM As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Scrap Percentage")> Public Property ScrapPercentage As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Quantity Percentage BOM")> Public Property QtyPercentageBOM As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Product Code", 20)> Public Property ProductCode As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Drawing Number", 4)> Public Property IssueNumber As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Revision Number", 4)> Public Property RevisionNumber As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Sequence Number", 4)> Public Property SequenceNumber As String
        ''' <summary>
        ''' Spare and Spare_1 to Spare_5 are data members, so they round-trip through serialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare", 14)> Public Property Spare As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Stage", 4)> Public Property Stage As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare_1")> Public Property Spare_1 As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare_2")> Public Property Spare_2 As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare_3")> Public Property Spare_3 As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare_4")> Public Property Spare_4 As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Spare_5")> Public Property Spare_5 As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Route Sequene Number", 4)> Public Property RouteSequenceNumber As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Description", 40)> Public Property ComponentDescription As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Kind", 1)> Public Property Kind As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Unit", 10)> Public Property ComponentUnit As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Reference")> Public Property ComponentReference As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Revision Number")> Public Property ComponentRevisionNumber As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Stage")> Public Property ComponentStage As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Issue No")> Public Property ComponentIssueNo As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Component Formula")> Public Property ComponentFormula As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Decimal Places", 1)> Public Property DecimalPlaces As String
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Expiry Date")> Public Property ExpiryDate As Date?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Weight in Kg")> Public Property UnitWeight As Double?
        <System.Runtime.Serialization.DataMember()>
        <DTOField("Usage Quantity")> Public Property UsageQuantity As Double?

#End Region

    End Class

    ''' <summary>
    ''' Collection contract in the same namespace, so a header's detail lines serialize as a
    ''' repeated list of BOMDetailDTO items.
    ''' </summary>
    <System.Runtime.Serialization.CollectionDataContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Class BOMDetailList
        Inherits BusinessListBase(Of BOMDetailDTO)

#Region "Constructor"

        ''' <summary>
        ''' Takes the owning header and records it as the list's parent via the inherited SetParent.
        ''' </summary>
        Public Sub New(ByVal parent As BOMHeaderDTO)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Protected so code outside the class hierarchy must pass a parent; a list created through
        ''' it starts with no parent set.
        ''' </summary>
        Protected Sub New()
            ' Required for deserialization.
        End Sub

#End Region

    End Class

End Namespace
