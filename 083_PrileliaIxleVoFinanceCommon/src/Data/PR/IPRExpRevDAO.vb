' Inserts and updates PRExpRevDTO with Boolean results, reads by code or by exp_rev_ind, and has a
' settable ICodeStructureProvider.
Imports Prilelia.IxleVo.Common.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Data.PR
    Public Interface IPRExpRevDAO
        Function Insert(ByVal prExpRevDAO As PRExpRevDTO) As Boolean
        Function Update(ByVal prExpRevDTO As PRExpRevDTO) As Boolean
        Function GetData(ByVal ExpCode As String) As PRExpRevDTO
        ''' <summary>
        ''' Typed by the ICodeStructureProvider interface, unlike the GL contracts here, which take
        ''' the concrete CodeStructureProvider.
        ''' </summary>
        Property CodeStructureProvider As ICodeStructureProvider

        Function GetAllData(ByVal exp_rev_ind As String) As IList(Of PRExpRevDTO)
    End Interface
End Namespace
