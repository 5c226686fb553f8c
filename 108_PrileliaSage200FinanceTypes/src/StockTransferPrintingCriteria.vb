Imports System.Runtime.Serialization

''' <summary>
''' Criteria for stock transfer printing
''' </summary>
<DataContract()>
Public Class StockTransferPrintingCriteria

#Region "Constructors"
    ''' <summary>
    ''' Create new instance of criteria
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

    ''' <summary>
    ''' Codes
    ''' </summary>
    <DataMember>
    Public Property Codes As List(Of String)

    ''' <summary>
    ''' Warehouses
    ''' </summary>
    <DataMember>
    Public Property Warehouses As List(Of String)

    ''' <summary>
    ''' Bins 
    ''' </summary>
    <DataMember>
    Public Property Bins As List(Of String)

End Class
