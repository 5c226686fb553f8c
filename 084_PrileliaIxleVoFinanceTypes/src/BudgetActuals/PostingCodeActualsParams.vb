' Describes the filter and option settings for a posting-code actuals request as a WCF data
' contract. It holds a list of nominal codes, start and end bounds for posting, account and
' cost-centre codes, a posting-code type, flags choosing which years' actuals are wanted, and an
' optional current period. Only members marked DataMember are serialized, so two properties stay
' with the process that set them.
Imports Prilelia.API.Types.BudgetActuals
Namespace BudgetActuals
<Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PostingCodeActualsParams


    <Runtime.Serialization.DataMember>
    Public Property NominalCodes As List(Of String)
    ''' <summary>
    ''' Each Start and End pair holds the two bounds of one range as strings, and DTOField gives
    ''' them only a caption.
    ''' </summary>
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Beginning of posting code")>
    Public Property StartPostCode As String
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Ending of posting code")>
    Public Property EndPostCode As String
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Beginning of account code")>
    Public Property StartAccountCode As String
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Ending of account code")>
    Public Property EndAccountCode As String
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Beginning of cost centre code")>
    Public Property StartCostCentre As String
    <Runtime.Serialization.DataMember>
    <DTO.Base.Attributes.DTOField("Ending of cost centre code")>
    Public Property EndCostCentre As String
    <Runtime.Serialization.DataMember>
    Public Property DoCostCentres As Boolean

    <Runtime.Serialization.DataMember>
    Public Property DetailOnly As Boolean
    <Runtime.Serialization.DataMember>
    Public Property PostingCodeType As PostingCodeType

    <Runtime.Serialization.DataMember>
    Public Property NextYearsActualsReportingRequired As Boolean
    <Runtime.Serialization.DataMember>
    Public Property LastYearsActualsReportingRequired As Boolean
    <Runtime.Serialization.DataMember>
    Public Property ThisYearsActualsReportingRequired As Boolean
    <Runtime.Serialization.DataMember>
    Public Property NextYearsActualsRequired As Boolean
    <Runtime.Serialization.DataMember>
    Public Property LastYearsActualsRequired As Boolean
    <Runtime.Serialization.DataMember>
    Public Property ThisYearsActualsRequired As Boolean
    ''' <summary>
    ''' Nullable, so Nothing stays distinct from period 0.
    ''' </summary>
    <Runtime.Serialization.DataMember>
    Public Property CurrentPeriodNumber As Short?

    ''' <summary>
    ''' This has no DataMember, so DataContractSerializer skips it. A value set before a service
    ''' call arrives on the other side as Nothing.
    ''' </summary>
    Public Property AdditionalSQLCondition As String
    <Runtime.Serialization.DataMember>
    Public Property GetCodesWithoutBudgets As Boolean

    ''' <summary>
    ''' This is likewise not a DataMember and does not survive serialization.
    ''' </summary>
    Public Property InitialBudgetCode As String


End Class
End Namespace
