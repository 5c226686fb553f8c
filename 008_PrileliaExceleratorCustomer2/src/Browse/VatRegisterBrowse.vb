' Provides VAT register records for a browse and narrows them by typed text. GetData returns every
' register from FinanceBrowseAPI. FilterRecord keeps only those whose Register contains the
' trimmed search value.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace Browse
    Public Class VATRegisterBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.CE.VATRegisterBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

#Region "Properties"

        Private _FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi
        ''' <summary>
        ''' The Dependency attribute marks this property for injection, so a container rather than
        ''' the constructor supplies the API.
        ''' </summary>
        <Dependency>
        Public Property FinanceBrowseAPI() As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi
            Get
                Return _FinanceBrowseAPI
            End Get
            Set(ByVal value As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi)
                _FinanceBrowseAPI = value
            End Set
        End Property

#End Region

#Region "BrowseBase Overrides"

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CeregsdDTO)
            Return FinanceBrowseAPI.GetVATRegisters
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As System.Collections.Generic.IList(Of CeregsdDTO)) As System.Collections.IList
            ' Matching is a case-sensitive substring test on the trimmed input. For example, " 12
            ' " becomes "12", which keeps a register "A12" but not "B13". ToList returns a new
            ' List and leaves the input list unchanged.
            Return checkValueInItems.Where(Function(x) x.Register.Contains(value.Trim)).ToList

        End Function


#End Region

    End Class

End Namespace
