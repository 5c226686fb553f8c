Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' This interface should be implemented by IAddressArray or a class
''' which has an AddressArray property
''' </summary>
Public Interface IMergeAddressLine
    ''' <summary>
    ''' Merges the address lines into one string, limited by fieldWidth.
    ''' </summary>
    Function GetMergedAddressLine(ByVal addressArray As IAddressArray, ByVal fieldWidth As Integer) As String
End Interface
