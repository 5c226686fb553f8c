' Abstract CountryCodes browse with no added members, whose protected constructor lets only
' derived classes create it.
Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    Public MustInherit Class CountryCodesBaseBrowse : Inherits Prilelia.Excelerator.Sage200.Browses.CountryCodes
        Protected Sub New()
        End Sub
    End Class
End Namespace
