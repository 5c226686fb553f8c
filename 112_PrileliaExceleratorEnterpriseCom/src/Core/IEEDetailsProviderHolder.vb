Namespace Core

    ''' <summary>
    ''' An object that works for the application and company its details provider names.
    ''' </summary>
    Public Interface IEEDetailsProviderHolder

        Property EnterpriseExceleratorDetailsProvider As IEnterpriseExceleratorDetailsProvider

    End Interface

End Namespace
