' Picks, from a collection of items tagged with a licence type, the one matching the licence type
' read from the injected store. The sync and async methods differ only in how they fetch that
' stored value.
Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.Common.LicType
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.LicType
    Public Class LicTypeSelector
        Implements ILicTypeSelector


        Public Sub New(determinant As IGetStore(Of LicenceType))
            _determinant = determinant
        End Sub

        Private ReadOnly _determinant As IGetStore(Of LicenceType)

        ''' <summary>
        ''' Returns the first match in enumeration order, so later items with the same type are
        ''' ignored. An empty collection or no match yields Nothing for T.
        ''' </summary>
        Public Function SelectItem(Of T As ILicType)(items As ICollection(Of T)) As T Implements ILicTypeSelector.SelectItem
            Dim selected As LicenceType = Me._determinant.GetItem()
            Return items.FirstOrDefault(Function(i) i.LicenceType = selected)
        End Function

        Public Async Function SelectItemAsync(Of T As ILicType)(items As ICollection(Of T)) As Task(Of T) Implements ILicTypeSelector.SelectItemAsync
            Dim selected As LicenceType = Await Me._determinant.GetItemAsync()
            Return items.FirstOrDefault(Function(i) i.LicenceType = selected)
        End Function

    End Class
End Namespace
