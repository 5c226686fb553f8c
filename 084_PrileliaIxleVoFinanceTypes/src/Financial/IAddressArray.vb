' Exposes the county and postcode parts of an address as settable strings.
Namespace Financial
Public Interface IAddressArray
    Property County As String
    Property PostCode As String
End Interface
End Namespace
