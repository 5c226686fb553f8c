' Returns the licence summary for this product, choosing which product code to ask about from the
' licence type that the injected LicenceCheck reports. Subclasses supply the standard and
' enterprise codes. LicenceCheck must be assigned before GetLicenceDTO is called, because the
' method uses it without checking it.
Imports Prilelia.API.Types.Licence
Imports Prilelia.API.Types.Core
Imports Prilelia.Logging
Namespace Licence
Public MustInherit Class LicenceService
    Implements ILicenceService
#Region "properties"
    Public MustOverride ReadOnly Property ProductCode As String Implements ILicenceService.ProductCode

    Public MustOverride ReadOnly Property EnterpriseProductCode As String Implements ILicenceService.EnterpriseProductCode

    ''' <summary>
    ''' Injecting licence checker
    ''' </summary>
    ''' <value>LicenceCheck dependency</value>
    Public Property LicenceCheck As ILicenceCheck


    ''' <summary>
    ''' Defines the default licence check method. Typically set to "A" (for Active session count)
    ''' </summary>
    Private _defaultLicMethod As String = "A"

    Public Sub New()

    End Sub

#End Region

#Region "ILicenceService"

    Public Function GetLicenceDTO() As LicenceDataDTO Implements ILicenceService.GetLicenceDTO

        ' The licence type comes from the checker, not from this class, so the same subclass can
        ' report either product code.
        Select Case LicenceCheck.LicenceType
            Case LicenceType.Standard
                Return LicenceCheck.GetLicenceSummary(ProductCode)

            Case LicenceType.Enterprise
                Return LicenceCheck.GetLicenceSummary(EnterpriseProductCode)

            Case Else
                ' Any licence type other than Standard or Enterprise gives no summary, so callers
                ' must handle Nothing.
                Return Nothing
        End Select


    End Function


#End Region

End Class

End Namespace
