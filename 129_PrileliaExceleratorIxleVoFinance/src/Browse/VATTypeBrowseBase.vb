' Serves as the abstract base for VAT type code/description browses. It only overrides
' FilterRecord, leaving data loading to subclasses.
Imports System.Collections.Generic
Imports Prilelia.Excelerator.IxleVo.Browse.Generic
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public MustInherit Class VATTypeBrowseBase
    Inherits SimpleCodeDescBrowsesBase

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub


    ''' <summary>
    ''' Returns Nothing for any input, so no filtered list is produced.
    ''' </summary>
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CECenacodeDTO)) As IList
        Return Nothing
    End Function


End Class
End Namespace
