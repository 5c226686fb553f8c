Namespace Interfaces
Public Interface IServiceProxy

    'Added for the PricingCheck app to skip some company specific checks during testing, although could be seen as useful to test pricing in one company when keeping another one as default
    Property overrideCompany() As String

End Interface
End Namespace
