Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace Browse
    ''' <summary>
    ''' The customer sheet's code look-ups that the metadata source names: each lists the codes of
    ''' its kind from the customer browse API and puts the chosen code into the browsed cell.
    ''' </summary>
    Public MustInherit Class CustomerCodeBrowseBase
        Inherits SimpleCodeDescBrowsesBase

        ''' <summary>
        ''' Passes the browse parameters straight to SimpleCodeDescBrowsesBase.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Each subclass's GetCodes reads this API without a check, so it has to be set before
        ''' GetData runs.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        ''' <summary>
        ''' GetData copies this onto ItemSource, so each kind of code gets its own window caption
        ''' without overriding ConfigureBrowse.
        ''' </summary>
        Protected MustOverride ReadOnly Property Caption As String

        ''' <summary>
        ''' Each subclass returns the codes of its kind from FinanceBrowseAPI.
        ''' </summary>
        Protected MustOverride Function GetCodes() As List(Of CECenacodeDTO)

        ''' <summary>
        ''' The caption is set before the codes are fetched, so it is in place on every data load.
        ''' Subclasses fill in only GetCodes and Caption.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            ItemSource.Caption = Caption
            Return GetCodes()
        End Function

        ''' <summary>
        ''' Ignores the value and the items, and returns Nothing.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CECenacodeDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' This browse offers the credit controllers.
    ''' </summary>
    Public Class CreditControllerBrowse
        Inherits CustomerCodeBrowseBase
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub
        ''' <summary>
        ''' The auto-property initializer supplies the MustOverride caption that GetData puts on
        ''' ItemSource.
        ''' </summary>
        Protected Overrides ReadOnly Property Caption As String = "Credit Controller Browse"
        Protected Overrides Function GetCodes() As List(Of CECenacodeDTO)
            Return FinanceBrowseAPI.GetCreditControllers
        End Function
    End Class

    ''' <summary>
    ''' This browse offers the carriers.
    ''' </summary>
    Public Class CarrierBrowse
        Inherits CustomerCodeBrowseBase
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub
        Protected Overrides ReadOnly Property Caption As String = "Carrier Browse"
        Protected Overrides Function GetCodes() As List(Of CECenacodeDTO)
            Return FinanceBrowseAPI.GetCarriers
        End Function
    End Class

    ''' <summary>
    ''' This browse offers the delivery methods.
    ''' </summary>
    Public Class DeliveryMethodBrowse
        Inherits CustomerCodeBrowseBase
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub
        Protected Overrides ReadOnly Property Caption As String = "Delivery Method Browse"
        Protected Overrides Function GetCodes() As List(Of CECenacodeDTO)
            Return FinanceBrowseAPI.GetDeliveryMethods
        End Function
    End Class

    ''' <summary>
    ''' This browse offers the delivery reasons.
    ''' </summary>
    Public Class DeliveryReasonBrowse
        Inherits CustomerCodeBrowseBase
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub
        Protected Overrides ReadOnly Property Caption As String = "Delivery Reason Browse"
        Protected Overrides Function GetCodes() As List(Of CECenacodeDTO)
            Return FinanceBrowseAPI.GetDeliveryReasons
        End Function
    End Class

    ''' <summary>The EC VAT registration states; the state goes into the browsed cell.</summary>
    Public Class ECVatRegistrationBrowse
        Inherits SimpleBrowseBase(Of EcvregmDTO)

        ''' <summary>
        ''' Passes the browse parameters straight to SimpleBrowseBase.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' GetData reads this API without a check, so it has to be set first.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        ''' <summary>
        ''' Unlike the code browses, this one sets its caption in ConfigureBrowse, together with its
        ''' two columns.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            Dim factory As New ColumnFactory(Of EcvregmDTO)
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                factory.Create("State", Function(x) x.ECState),
                factory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "EC VAT Registration Browse"
        End Sub

        Protected Overrides Function GetData() As IList(Of EcvregmDTO)
            Return FinanceBrowseAPI.GetECVatRegistration
        End Function

        ''' <summary>
        ''' Ignores both arguments and returns Nothing, as the code browses do.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of EcvregmDTO)) As System.Collections.IList
            Return Nothing
        End Function

        ''' <summary>
        ''' Only ECState reaches the sheet, written to CurrentRange at lineIndex. The description is
        ''' for display only.
        ''' </summary>
        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As EcvregmDTO)
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.ECState)
        End Sub
    End Class

    ''' <summary>The customers; the chosen code goes into the row's group reference.</summary>
    Public Class GroupReferenceBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.SL.CustomersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        ''' <summary>
        ''' The target is the CustomerDTO GroupCustomer field, named by expression rather than
        ''' CurrentRange. The chosen account code therefore lands in the row's group reference
        ''' whichever cell opened the browse. The CType to Object fits the property into the
        ''' expression's type.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(useIndex, Function(x) CType(x.GroupCustomer, Object), resultSet.AccountCode)
        End Sub

        ''' <summary>
        ''' Lists every customer from the customer browse API.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetCustomers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class

    ''' <summary>The customers; the chosen code goes into the row's account code (the key).</summary>
    Public Class CustomerBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.SL.CustomersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            ' This has the same shape as GroupReferenceBrowse, but the code goes into the row's
            ' AccountCode field instead.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(useIndex, Function(x) CType(x.AccountCode, Object), resultSet.AccountCode)
        End Sub

        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetCustomers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class

    ''' <summary>The sixth customer analysis code (the range's last digit picks the code).</summary>
    Public Class AnalysisCodeFBrowse
        Inherits SLAnalysisCodes

        ''' <summary>
        ''' This class adds only a constructor. All of its behaviour comes from SLAnalysisCodes.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub
    End Class
End Namespace

Namespace Browse
    ''' <summary>The customers offered for a download.</summary>
    Public Class CustomerDownload
        Inherits AccountDownload

        ''' <summary>
        ''' Passes the browse parameters straight to AccountDownload.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' This is the only override. It uses the inherited FinanceBrowseAPI to list the customers,
        ''' and AccountDownload does the rest.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetCustomers
        End Function
    End Class
End Namespace
