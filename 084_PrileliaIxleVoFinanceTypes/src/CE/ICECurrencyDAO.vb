' Data access for currency records keyed by base, year, currency and type, with exact reads,
' closest-match lookups, save and delete. It inherits ICacheDataAccessed. The GetData overloads
' that take fewer keys are marked Obsolete in favour of GetClosest with the same arguments.
Imports Prilelia.API.Types.Interfaces

Namespace CE
Public Interface ICECurrencyDAO
    Inherits ICacheDataAccessed

    ''' <summary>
    ''' Reads on all four key parts; Exists and Delete take the same four parts in the same order.
    ''' </summary>
    Function GetData(base As String, year As String, currency As String, type As String) As CECurrencyDTO

    Function GetClosest(currency As String) As CECurrencyDTO

    <Obsolete("This method is deprecated, use GetClosest instead.")>
    Function GetData(currency As String) As CECurrencyDTO

    Function GetClosest(base As String, currency As String, type As String) As CECurrencyDTO

    ''' <summary>
    ''' Here year comes last, whereas GetData puts it second, so positional calls must follow each
    ''' signature exactly.
    ''' </summary>
    Function GetClosest(base As String, currency As String, type As String, year As String) As CECurrencyDTO

    <Obsolete("This method is deprecated, use GetClosest instead.")>
    Function GetData(base As String, currency As String) As CECurrencyDTO

    Function GetClosest(base As String, currency As String) As CECurrencyDTO

    Function Exists(currencyCode As String) As Boolean

    Function CurrencyBrowseData() As List(Of CurrencyCodeDTO)

    ''' <summary>
    ''' Returns only a string, while FindFrequencyDTOForType returns the whole CECurrencyDTO for the
    ''' same type argument.
    ''' </summary>
    Function FindFrequencyForType(type As String) As String

    Function GetCurrencyTypes() As List(Of CurrencyTypeDTO)

    Sub Save(cecurrDTO As CECurrencyDTO)

    Function FindFrequencyDTOForType(type As String) As CECurrencyDTO

    Sub Delete(base As String, year As String, currency As String, type As String)

    Function Exists(base As String, year As String, currency As String, type As String) As Boolean

End Interface
End Namespace
