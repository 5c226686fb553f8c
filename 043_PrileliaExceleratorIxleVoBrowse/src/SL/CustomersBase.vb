' Sets up an abstract customer browse over AccountDownloadDTO rows. The columns are built in a
' separate protected AddColumns. ConfigureBrowse creates an empty list, has AddColumns fill it,
' and then attaches it with the caption "Customers" to the inherited ItemSource. The constructor
' only passes the browse parameters to SimpleBrowseBase.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.BrowseCore

Namespace SL


    Public MustInherit Class CustomersBase

        Inherits SimpleBrowseBase(Of Account.AccountDownloadDTO)
        ''' <summary>
        ''' Appends to the caller's list rather than making a new one, so a caller can add columns
        ''' of its own before or after these.
        ''' </summary>
        Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
            ' Uses a typed ColumnFactory instance, where the supplier browse calls the shared
            ' ColumnFactory.Create.
            Dim CF = New ColumnFactory(Of AccountDownloadDTO)
            propertyList.Add(CF.Create("Alpha", Function(x As Account.AccountDownloadDTO) x.Alpha))
            ' The account code appears under the heading "Customer".
            propertyList.Add(CF.Create("Customer", Function(x As Account.AccountDownloadDTO) x.AccountCode))
            propertyList.Add(CF.Create("Name", Function(x As Account.AccountDownloadDTO) x.Name))
            propertyList.Add(CF.Create("Alpha", Function(x As Account.AccountDownloadDTO) x.Alpha))
            propertyList.Add(CF.Create("Address 1", Function(x As Account.AccountDownloadDTO) x.Address1))
            propertyList.Add(CF.Create("Address 2", Function(x As Account.AccountDownloadDTO) x.Address2))
            propertyList.Add(CF.Create("Address 3", Function(x As Account.AccountDownloadDTO) x.Address3))
            propertyList.Add(CF.Create("Address 4", Function(x As Account.AccountDownloadDTO) x.Address4))
            propertyList.Add(CF.Create("Postcode", Function(x As Account.AccountDownloadDTO) x.PostCode))
            propertyList.Add(CF.Create("Telephone", Function(x As Account.AccountDownloadDTO) x.Telephone))
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            Dim propertyList As New List(Of ColumnDetails)
            ' The list starts empty, so the columns shown are exactly those AddColumns appends, in
            ' its order.
            AddColumns(propertyList)
            ItemSource.PropertiesToDisplay = propertyList
            ItemSource.Caption = "Customers"
        End Sub

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub


    End Class

End Namespace
