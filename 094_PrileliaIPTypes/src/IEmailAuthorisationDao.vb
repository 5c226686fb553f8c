''' <summary>
''' User to store and obtain email authorisation tokens 
''' for the Email Authorisation Controller, for Product Auth
''' </summary>
Public Interface IEmailAuthorisationDao

    ''' <summary>
    ''' Read and delete both use the same key string.
    ''' </summary>
    Function GetEmailAuthorisationDetails(ByVal key As String) As EmailAuthorisationDTO

    ''' <summary>
    ''' Insert and delete report their outcome as a Boolean, which the caller must check.
    ''' </summary>
    Function InsertEmailAuthorisationDetails(ByVal emailAuthDto As EmailAuthorisationDTO) As Boolean

    Function DeleteEmailAuthorisationDetails(ByVal key As String) As Boolean

End Interface
