' Builds the Excel column metadata for supplier records on top of the shared trader metadata.
' After the base definitions it adds bank columns under the Bank heading, payment and factor-house
' columns under Payment, and a core Sage company column. A blank-range default is switched on
' around most bank columns and then off again. The browse properties are read while this runs, so
' they must be set first.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared.Ribbons
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports Prilelia.Sage200.Types

Namespace Prilelia.Excelerator.Sage200.Suppliers
Public Class StandardExcelMetadataSource
    Inherits Sage200.Finance.TraderExcelMetadataSource(Of SupplierDTO)

    ''' <summary>
    ''' The reference is copied into the Payment Group field when the metadata is defined, so a
    ''' value set afterwards is never seen by that field.
    ''' </summary>
    Public Property PaymentGroupsBrowse As IBrowse
    Public Property FactorHousesBrowse As IBrowse

    Protected Overrides Sub DefineModuleMetadata(metaData As ExcelBasicMetaData)
        MyBase.DefineModuleMetadata(metaData)

        'Define all Group Headings
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Bank", "Bank"))

        'First get all the columns by first slotting them into the groups
        With metaData.MetaDataFields
            'Get the Browse / Export Index column
            .Item(Of SupplierDTO)(Function(x) x.AccountReference)
            'Bank 
            .Add(Of SupplierDTO)(Function(x) x.SortCode, HeadDetailInd.Detail, GroupNames.Bank).BlankRangeExists = MyBase.BlankRangesExist 'First column under Bank group will need a blank range
            ' The explicit caption and description replace the default name "AccountNumber" shown
            ' for this column.
            With .Add(Of SupplierDTO)(Function(x) x.AccountNumber, HeadDetailInd.Detail, GroupNames.Bank, "Bank Account Number")
                .Description = "Bank Account Number"
                .BlankRangeExists = MyBase.BlankRangesExist
            End With
            .Add(Of SupplierDTO)(Function(x) x.AccountName, HeadDetailInd.Detail, GroupNames.Bank, "Bank Account Name").Description = "Bank Account Name"
            ' From here the following bank fields take the base class's blank-range setting as
            ' their default, not each one setting it.
            .DefaultBlankRangeExists = MyBase.BlankRangesExist
            .Add(Of SupplierDTO)(Function(x) x.BankPaymentReference, HeadDetailInd.Detail, GroupNames.Bank)
            .Add(Of SupplierDTO)(Function(x) x.IBAN, HeadDetailInd.Detail, GroupNames.Bank)
            .Add(Of SupplierDTO)(Function(x) x.SwiftNumber, HeadDetailInd.Detail, GroupNames.Bank)
            .Add(Of SupplierDTO)(Function(x) x.RollNumber, HeadDetailInd.Detail, GroupNames.Bank)
            .Add(Of SupplierDTO)(Function(x) x.BACSReference, HeadDetailInd.Detail, GroupNames.Bank)
            .Add(Of SupplierDTO)(Function(x) x.AdditionalReference, HeadDetailInd.Detail, GroupNames.Bank).AllowNewLineCharacters = True
            .Add(Of SupplierDTO)(Function(x) x.NonUKSortCode, HeadDetailInd.Detail, GroupNames.Bank)
            ' Put back to False so the Payment fields below do not take the bank block's setting.
            .DefaultBlankRangeExists = False
            'Payment
            .Add(Of SupplierDTO)(Function(x) x.PaymentGroup, HeadDetailInd.Detail, "Payment").BrowseObject = PaymentGroupsBrowse
            .Add(Of SupplierDTO)(Function(x) x.FactorHouseName, HeadDetailInd.Detail, "Payment").BrowseObject = FactorHousesBrowse

            .Add(Of SupplierDTO)(Function(x) x.FactorHousePostCode, HeadDetailInd.Detail, "Payment").SpecialProperties = ExcelSpecialProperties.SupplierOnly
            .Add(Of SupplierDTO)(Function(x) x.FactorHouseTelephone, HeadDetailInd.Detail, "Payment").SpecialProperties = ExcelSpecialProperties.SupplierOnly

            ' Looks up the field added above and gives it a blank range, which the default reset
            ' left off.
            .Item(Of SupplierDTO)(Function(x) x.FactorHouseName).BlankRangeExists = MyBase.BlankRangesExist
        End With

        With metaData.MetaDataFields
            ' Belongs to the base DTO at core level with no group heading, so it sits outside Bank
            ' and Payment.
            With .Add(Of SupplierBaseDTO)(Function(x) x.Company, HeadDetailInd.Core, Nothing, "Sage Company")
                .BrowseColumn = "sage_company"
                .AddDownloadOnly = False
            End With
        End With
    End Sub

    ''' <summary>
    ''' Casts every selected row to SupplierDTO and passes the list with idx, so a non-supplier row
    ''' or another Excelerator type raises InvalidCastException.
    ''' </summary>
    Private Sub PutSelectedSuppliersToSheet(vm As BasicBrowseViewModel, idx As Integer)
        CType(MyBase.Excelerator, Excelerator).PutSupplierToSheet(CType(vm.FullSelectedData, IEnumerable(Of Object)).Cast(Of SupplierDTO)().ToList(), idx)
    End Sub

End Class
End Namespace
