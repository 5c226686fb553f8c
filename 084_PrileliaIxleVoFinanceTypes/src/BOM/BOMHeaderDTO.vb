Imports Prilelia.DTO.Base
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace BOM

    ''' <summary>
    ''' Plain data contract with no DTOField labels or lengths. The wire contract follows the member
    ''' names, so renaming a property breaks existing clients.
    ''' </summary>
    <DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
    Public Class SpecialMaterialDTO
        Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO

        <DataMember()> Public Property Code As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property LongDescription As String
        <DataMember()> Public Property UnitDescription As String
        <DataMember()> Public Property AnalysisGroupA As String
        <DataMember()> Public Property AnalysisGroupB As String
        <DataMember()> Public Property AnalysisGroupC As String
        ''' <summary>
        ''' The cost fields are non-nullable Double, so an unset cost is sent as 0 rather than left
        ''' out.
        ''' </summary>
        <DataMember()> Public Property UnitCost As Double
        <DataMember()> Public Property TemporaryMaterial As String
        <DataMember()> Public Property ExtraDescription1 As String
        <DataMember()> Public Property ExtraDescription2 As String
        <DataMember()> Public Property ExtraDescription3 As String
        <DataMember()> Public Property ExtraDescription4 As String
        <DataMember()> Public Property LabourCost As Double
        <DataMember()> Public Property OverheadCost As Double
        <DataMember()> Public Property SubContractCost As Double
        <DataMember()> Public Property Spare As String

    End Class


    ''' <summary>
    ''' One bill-of-materials header. Its detail rows are exposed both as BOMDetailList and as the
    ''' base-class Children.
    ''' </summary>
    <DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
    Public Class BOMHeaderDTO
        Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO

        ''' <summary>
        ''' Warehouse code
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Warehouse", 2)>
        <DataMember()>
        Public Property Warehouse As String

        ''' <summary>
        ''' Product code
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Product", 40)>
        <DataMember()>
        Public Property Product As String

        ''' <summary>
        ''' Alpha code
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Alpha Code", 10)>
        <DataMember()>
        Public Property AlphaCode As String

        ''' <summary>
        ''' Batch size
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Batch Size")>
        <DataMember()>
        Public Property BatchSize As Double?

        ''' <summary>
        ''' Decimal places
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Decimal Places", 1)>
        <DataMember()>
        Public Property DecimalPlaces As String ' F-1

        ''' <summary>
        ''' Description
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Description", 40)>
        <DataMember()>
        Public Property Description As String


        ''' <summary>
        ''' Instruction 1
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Instruction 1", 30)>
        <DataMember()>
        Public Property Instruction1 As String


        ''' <summary>
        ''' Instruction 2
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Instruction 2", 30)>
        <DataMember()>
        Public Property Instruction2 As String


        ''' <summary>
        ''' Instruction 3
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Instruction 3", 30)>
        <DataMember()>
        Public Property Instruction3 As String


        ''' <summary>
        ''' Instruction 4
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Instruction 4", 30)>
        <DataMember()>
        Public Property Instruction4 As String


        ''' <summary>
        ''' Drawing No.
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Drawing Number", 20)>
        <DataMember()>
        Public Property DrawingNumber As String


        ''' <summary>
        ''' Next. Circuit No.
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Next Circuit Number")>
        <DataMember()>
        Public Property NextCircuitNumber As Integer?


        ''' <summary>
        ''' Reject %
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Reject Percent")>
        <DataMember()>
        Public Property RejectPercent As Double?


        ''' <summary>
        ''' 2nd. Drawing No.
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("2nd. Drawing Number", 20)>
        <DataMember()>
        Public Property SecondDrawingNumber As String

        ''' <summary>
        ''' Has no DataMember or DTOField attribute, so DataContractSerializer leaves it out of the
        ''' message. A value set here does not reach the other side of the service.
        ''' </summary>
        Public Property CurrentRevisionNumber As String


        ''' <summary>
        ''' Revision No.(not used for update if BmAsSRev is YES)
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Revision Number (not used for update if BMASSREV is YES)", 4)>
        <DataMember()>
        Public Property RevisionNumber As String


        ''' <summary>
        ''' 2nd. Revision No.(not used for update if BmAsSRev is YES)
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("2nd. Revision Number (not used for update if BMASSREV is YES)", 4)>
        <DataMember()>
        Public Property SecondRevisionNumber As String


        ''' <summary>
        ''' Revision date(not used for update if BmAsSRev is YES)
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Revision Date (not used for update if BMASSREV is YES)")>
        <DataMember()>
        Public Property RevisionDate As Date?


        ''' <summary>
        ''' Phantom assembly
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Phantom Assembly", 1)>
        <DataMember()>
        Public Property PhantomAssembly As String ' A-1


        ''' <summary>
        ''' Security class
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Security Class", 1)>
        <DataMember()>
        Public Property SecurityClass As String ' A-1


        ''' <summary>
        ''' Security reference
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Security Reference", 10)>
        <DataMember()>
        Public Property SecurityReference As String


        ''' <summary>
        ''' Spare
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Spare", 14)>
        <DataMember()>
        Public Property Spare As String ' A-14


        ''' <summary>
        ''' Spare_1
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Spare_1")>
        <DataMember()>
        Public Property Spare_1 As Double?


        ''' <summary>
        ''' Spare_2
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Spare_2")>
        <DataMember()>
        Public Property Spare_2 As Double?


        ''' <summary>
        ''' Spare_3
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Spare_3")>
        <DataMember()>
        Public Property Spare_3 As Double?


        ''' <summary>
        ''' Spare_4
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Spare_4")>
        <DataMember()>
        Public Property Spare_4 As Double?


        ''' <summary>
        ''' Unit
        ''' </summary>
        ''' <value>~</value>
        ''' <returns>~</returns>
        <DTOField("Unit Description", 10)>
        <DataMember()>
        Public Property Unit As String


        ''' <summary>
        ''' Backing field for the lazily created detail list.
        ''' </summary>
        Private _BOMDetailList As BOMDetailList

        ''' <summary>
        ''' Marked INCLUDED instead of given a length, because it holds a nested list rather than a
        ''' single field.
        ''' </summary>
        <DTOField("BOM Detail", SpecialProperties.INCLUDED Or SpecialProperties.ChildList)>
        <DataMember()>
        Public Property BOMDetailList As BOMDetailList
            Get
                ' The getter never returns Nothing. DataContractSerializer does not run
                ' constructors, so a header deserialized without details still gets an empty list
                ' here. Assigning Nothing is also replaced by a fresh empty list on the next read.
                If Me._BOMDetailList Is Nothing Then
                    ' Passes Me so the new list is parented to this header.
                    Me._BOMDetailList = New BOMDetailList(Me)
                End If

                Return Me._BOMDetailList
            End Get
            Set(value As BOMDetailList)
                ' The assigned list is stored as given, and its parent is not reset here.
                Me._BOMDetailList = value
            End Set
        End Property

        ''' <summary>
        ''' Lets code that works on the base type reach the detail rows.
        ''' </summary>
        Public Overrides Property Children As Core.IChildrenList
            Get
                Return Me.BOMDetailList
            End Get
            Set(value As Core.IChildrenList)
                ' Assigning Children always throws, so replace details through BOMDetailList
                ' instead.
                Throw New NotImplementedException
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Serialized as a collection of BOMHeaderDTO elements.
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.vendor.example/IxleVo")> _
    Public Class BOMHeaderList
        Inherits Core.BusinessListBase(Of BOMHeaderDTO)

        Sub New(ByVal parent As BOMBaseDTO)
            MyBase.New()
            ' Records the owning object so headers created through this list can reach it.
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Leaves the list without a parent. DataContractSerializer needs a parameterless
        ''' constructor on collection contracts, so this one must stay.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
