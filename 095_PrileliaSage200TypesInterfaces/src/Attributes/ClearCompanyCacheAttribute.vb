Namespace Global.Prilelia.Sage200.Types.Attributes

    ''' <summary>
    ''' Marks a business API method after which the values cached for the company are stale; the
    ''' caching interceptor empties that cache before the call.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class ClearCompanyCacheAttribute
        Inherits Attribute
    End Class
End Namespace
