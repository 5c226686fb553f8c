' Describes one posting code: an account code that may be paired with a cost centre, plus posting
' settings inherited from AccountCodeCommonDTO. Several inherited settings are overridden only to
' mark them not nullable. A posting code can be built from a cost centre and account code pair, or
' copied from another posting code.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace GL
    <Serializable(),
     DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class PostingCodeDTO
        Inherits AccountCodeCommonDTO

        <DataMember(),
         DTOField("Account Code (Use with Cost Centre, instead of Nominal Code)", 16)>
        Public Property AccountCode As String

        <DataMember(),
         DTOField("Cost Centre (Use with Account Code, instead of Nominal Code)", 16)>
        Public Property CostCentre As String

        <DataMember()>
        Public Property PRPostType As String

        <DataMember(),
         DTOField("Description Formula", 30)>
        Public Property DescriptionFormula As String

        <DataMember(),
         DTOField("Project Flag (CODDA0567 only)", 1)>
        Public Property ProjectFlag As String

        ''' <summary>
        ''' These overrides add no logic. They only attach NotNullable so that these inherited
        ''' fields are flagged as not nullable for this type, including the Boolean? ones.
        ''' </summary>
        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property ArchivePeriod As String

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property CreditDebitInd As String

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property DirectPosting As String

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property Revalue As Boolean?

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property SummaryPosting As Boolean?

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property AccountType As String

        <DataMember(),
         DTOFieldOverride(OverrideType.NotNullable, True)>
        Public Overrides Property CurrencyCode As String

        <DataMember(),
         DTOField("Spare", 5)>
        Public Property Spare As String

        Public Overloads Sub CopyFrom(ByRef postingCodeDTO As PostingCodeDTO)
            ' The base copy runs first, then the five fields this class declares are copied.
            ' ProjectFlag and SubLevels are left unchanged, and the ByRef argument is never
            ' reassigned.
            MyBase.CopyFrom(CType(postingCodeDTO, AccountCodeCommonDTO))

            With postingCodeDTO
                Me.AccountCode = .AccountCode
                Me.CostCentre = .CostCentre
                Me.PRPostType = .PRPostType
                Me.DescriptionFormula = .DescriptionFormula
                Me.Spare = .Spare
            End With

        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Combines the two codes into Code, so cost centre CC1 with account 4000 gives CC1-4000,
        ''' while AccountCode and CostCentre keep the parts. Apart from the cost centre code, every
        ''' copied value comes from the account code.
        ''' </summary>
        Public Sub New(costcentreDTO As CostCentreDTO, accountCodeDTO As AccountCodeDTO)
            With accountCodeDTO
                Me.Code = costcentreDTO.Code & "-" & .Code
                Me.Description = .Description
                Me.DirectPosting = .DirectPosting
                Me.Suspended = .Suspended
                Me.AccountCode = .Code
                Me.CostCentre = costcentreDTO.Code
                Me.AccountType = .AccountType
            End With

        End Sub

        ''' <summary>
        ''' Has no DataMember, so the data contract leaves nested posting codes out.
        ''' </summary>
        Public Property SubLevels As PostingCodeList

    End Class

End Namespace
