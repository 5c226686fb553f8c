' Sets up an abstract supplier browse over AccountDownloadDTO rows. ConfigureBrowse builds a list
' of columns, each a heading paired with a lambda that reads one property of the account row. It
' then attaches the list and the caption "Suppliers" to the inherited ItemSource. The constructor
' only hands the browse parameters to SimpleBrowseBase.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Finance.Types

Namespace PL


    Public MustInherit Class SuppliersBase

        Inherits SimpleBrowseBase(Of Account.AccountDownloadDTO)

        Protected Overrides Sub ConfigureBrowse()
            Dim propertyList As New List(Of ColumnDetails)

            propertyList.Add(ColumnFactory.Create("Alpha", Function(x As Account.AccountDownloadDTO) x.Alpha))
            ' The account code appears under the heading "Supplier"; the customer browse uses the
            ' same DTO with the heading "Customer".
            propertyList.Add(ColumnFactory.Create("Supplier", Function(x As Account.AccountDownloadDTO) x.AccountCode))
            propertyList.Add(ColumnFactory.Create("Name", Function(x As Account.AccountDownloadDTO) x.Name))
            propertyList.Add(ColumnFactory.Create("Alpha", Function(x As Account.AccountDownloadDTO) x.Alpha))
            ' The four address lines come in field order, then the postcode and telephone.
            propertyList.Add(ColumnFactory.Create("Address 1", Function(x As Account.AccountDownloadDTO) x.Address1))
            propertyList.Add(ColumnFactory.Create("Address 2", Function(x As Account.AccountDownloadDTO) x.Address2))
            propertyList.Add(ColumnFactory.Create("Address 3", Function(x As Account.AccountDownloadDTO) x.Address3))
            propertyList.Add(ColumnFactory.Create("Address 4", Function(x As Account.AccountDownloadDTO) x.Address4))
            propertyList.Add(ColumnFactory.Create("Postcode", Function(x As Account.AccountDownloadDTO) x.PostCode))
            propertyList.Add(ColumnFactory.Create("Telephone", Function(x As Account.AccountDownloadDTO) x.Telephone))

            ' The list is assigned once every column has been added, and the columns show in the
            ' order they were appended.
            ItemSource.PropertiesToDisplay = propertyList
            ItemSource.Caption = "Suppliers"
        End Sub

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub


    End Class

End Namespace
