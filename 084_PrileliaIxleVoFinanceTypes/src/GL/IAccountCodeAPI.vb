Imports System.ServiceModel
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>
''' Master record contracts of the nominal account codes, cost centres and posting codes.
''' </summary>
<ServiceKnownType(GetType(AccountCodeBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IAccountCodeAPI
    Inherits IMasterRecordAPI(Of AccountCodeDTO)
End Interface

''' <summary>
''' ServiceKnownType lets CostCentreBaseDTO instances travel in this contract's messages where a
''' declared type is expected, so the serializer can resolve them.
''' </summary>
<ServiceKnownType(GetType(CostCentreBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ICostCentreAPI
    Inherits IMasterRecordAPI(Of CostCentreDTO)
End Interface

''' <summary>
''' PostingCodeBaseDTO is declared as a known type for the same reason, so posting code messages can
''' carry it.
''' </summary>
<ServiceKnownType(GetType(PostingCodeBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IPostingCodeAPI
    Inherits IMasterRecordAPI(Of PostingCodeDTO)
End Interface
