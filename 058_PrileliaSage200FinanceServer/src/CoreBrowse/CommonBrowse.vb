' Lets browse screens list customers and suppliers, returning only the requested fields as rows of
' strings for active or inactive records. Each data-access object is resolved from
' InstancesManager on first use and cached in a private field. Reset clears those fields, so the
' next call resolves fresh instances; calling Reset between requests keeps a cached object from
' outliving the registration it came from.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Finance.Server.Stock
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Prilelia.Sage200.Finance.Server.SalesLedger
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Finance.Server.CoreBrowse
    Public Class CommonBrowse
        Implements ICommonBrowse

        Private _stockSDAO As StockSDAO
        Private _supplierDAO As ISupplierSDAO
        Private _customerSDAO As ICustomerSDAO
        ''' <summary>
        ''' Resolved by the concrete type key "StockSDAO", while the other two use interface keys.
        ''' </summary>
        <IgnoreDataMember()> Private ReadOnly Property StockSDAO() As StockSDAO
            Get
                If _stockSDAO Is Nothing Then
                    _stockSDAO = InstancesManager.Resolve(Of StockSDAO)("StockSDAO")
                End If

                Return _stockSDAO
            End Get
        End Property
        <IgnoreDataMember()> Private ReadOnly Property SupplierSDAO() As ISupplierSDAO

            Get

                If _supplierDAO Is Nothing Then
                    _supplierDAO = InstancesManager.Resolve(Of ISupplierSDAO)("ISupplierSDAO")
                End If

                Return _supplierDAO

            End Get

        End Property
        <IgnoreDataMember()> Private ReadOnly Property CustomerSDAO() As ICustomerSDAO

            Get

                If _customerSDAO Is Nothing Then
                    _customerSDAO = InstancesManager.Resolve(Of ICustomerSDAO)("ICustomerSDAO")
                End If
                Return _customerSDAO
            End Get
        End Property

        ''' <summary>
        ''' activeStatus and the field names are passed through unchanged; each inner list is one
        ''' customer's values for those fields.
        ''' </summary>
        Public Function GetCustomersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ICommonBrowse.GetCustomersByFields

            Return CustomerSDAO.GetCustomersByFields(activeStatus, fields)

        End Function

        Public Function GetSuppliersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ICommonBrowse.GetSuppliersByFields

            Return SupplierSDAO.GetSuppliersByFields(activeStatus, fields)

        End Function
        ''' <summary>
        ''' Clears all three cached instances; each property re-resolves on its next read.
        ''' </summary>
        Public Sub Reset() Implements ICommonBrowse.Reset
            _stockSDAO = Nothing
            _customerSDAO = Nothing
            _supplierDAO = Nothing
        End Sub
    End Class
End Namespace
