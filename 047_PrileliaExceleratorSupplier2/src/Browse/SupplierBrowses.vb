Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
    ''' <summary>The suppliers; the chosen code goes into the row's account code (the key).</summary>
    Public Class SupplierBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.PL.SuppliersBase

        ''' <summary>
        ''' Hands the browse parameters straight to SuppliersBase, which builds the browse from
        ''' them.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Must be assigned before the browse loads its data, because GetData calls it without
        ''' checking for Nothing.
        ''' </summary>
        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        ''' <summary>
        ''' Writes the picked supplier's account code into line useIndex, in the column bound to
        ''' SupplierDTO's AccountCode property; the selector is cast to Object so one PutValue
        ''' overload serves any property type.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            SpreadsheetIOAPI.PutValue(Of SupplierDTO)(useIndex, Function(x) CType(x.AccountCode, Object), resultSet.AccountCode)
        End Sub

        ''' <summary>
        ''' The browse lists the full supplier list from the finance browse API, unfiltered here.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetSuppliers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class

    ''' <summary>The VAT registers; the register goes into the browsed cell.</summary>
    Public Class VATRegisterBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.CE.VATRegisterBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Used only by GetData; columns, caption and the copy into the cell come from
        ''' VATRegisterBase.
        ''' </summary>
        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Protected Overrides Function GetData() As IList(Of CeregsdDTO)
            Return FinanceBrowseAPI.GetVATRegisters
        End Function
    End Class

    ''' <summary>The tax retention codes; the code goes into the browsed cell.</summary>
    Public Class RetentionCodeBrowse
        Inherits SimpleBrowseBase(Of CeracodeDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        ''' <summary>
        ''' Builds two columns from CeracodeDTO, retention code then description, and the caption
        ''' the browse window shows.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            Dim factory As New ColumnFactory(Of CeracodeDTO)
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                factory.Create("Code", Function(x) x.RetentionCode),
                factory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "Retention Code Browse"
        End Sub

        Protected Overrides Function GetData() As IList(Of CeracodeDTO)
            Return FinanceBrowseAPI.GetRetentionCodes
        End Function

        ''' <summary>
        ''' Unlike SupplierBrowse, the code goes into the cell range the browse was opened from
        ''' (CurrentRange) on line lineIndex, not into a column chosen by property.
        ''' </summary>
        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CeracodeDTO)
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.RetentionCode)
        End Sub
    End Class

    ''' <summary>The EC states a supplier despatches from; the state goes into the browsed cell.</summary>
    Public Class DespatchStatusBrowse
        Inherits SimpleBrowseBase(Of EcvregmDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        ''' <summary>
        ''' Same shape as RetentionCodeBrowse: state and description columns over the EC VAT
        ''' registration records.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            Dim factory As New ColumnFactory(Of EcvregmDTO)
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                factory.Create("State", Function(x) x.ECState),
                factory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "Despatch State Browse"
        End Sub

        Protected Overrides Function GetData() As IList(Of EcvregmDTO)
            Return FinanceBrowseAPI.GetECVatRegistration
        End Function

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As EcvregmDTO)
            ' The EC state is the value written back; the description is only shown in the browse.
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.ECState)
        End Sub
    End Class

    ''' <summary>The suppliers offered for a download.</summary>
    Public Class SupplierDownload
        Inherits AccountDownload

        ''' <summary>
        ''' Reuses AccountDownload unchanged except for its data source.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' FinanceBrowseAPI here is AccountDownload's own, as this class declares none.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetSuppliers
        End Function
    End Class
End Namespace
