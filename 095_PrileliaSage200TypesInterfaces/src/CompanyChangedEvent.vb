Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' Published when the user picks another Sage 200 company; handlers drop what they hold for the
    ''' company that was active before.
    ''' </summary>
    Public Class CompanyChangedEvent
    End Class
End Namespace
