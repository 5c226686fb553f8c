' Declares only contracts, with no state or logic, for data-access classes that read and write
' stock, reference and cost-of-sales records as DTOs. Most stock contracts key a record by a
' warehouse and product pair, and ISttechDAO adds a page number to that key. Reads return lists or
' single DTOs, and writes mostly report their outcome as a Boolean.
Option Explicit On

Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Distribution.Types.DTO

#Region "Interfaces for DAOs used by the DataAccess Factory"


Namespace Data.ST

    ''' <summary>
    ''' GetData returns a list for one warehouse and product, so several rows may share that key;
    ''' Delete is a Sub and reports no outcome.
    ''' </summary>
    Public Interface ISTPRExDAO

        Function GetData(ByVal warehouse As String, ByVal product As String) As IList(Of STPRExDTO)

        Function InsertRow(ByVal objectToSave As STPRExDTO) As Boolean

        Sub Delete(ByVal warehouse As String, ByVal product As String)

    End Interface

    Public Interface ISTnlrefDAO
        Function GetData() As IList(Of STnlrefDTO)

        Function GetData(ByVal nlCategory As String) As IList(Of STnlrefDTO)


    End Interface

    Public Interface IStockEMDAO

        Function GetData(ByVal warehouse As String, ByVal product As String) As StockEMDTO

        Function InsertRow(ByVal stockem As StockEMDTO) As Boolean

        Function Update(ByVal stockem As StockEMDTO) As Boolean

        Function Delete(ByVal warehouse As String, ByVal product As String) As Boolean
    End Interface

    Public Interface IStockpgDAO

        Function GetData(ByVal warehouse As String, ByVal product As String) As StockxpgDTO

        Function InsertRow(ByVal stockpg As StockxpgDTO) As Boolean

        Function Update(ByVal stockpg As StockxpgDTO) As Boolean

        Function Delete(ByVal warehouse As String, ByVal product As String) As Boolean
    End Interface


    ''' <summary>
    ''' Every fetch, delete and existence check takes the same three-part key, with pageNumber
    ''' passed as a String.
    ''' </summary>
    Public Interface ISttechDAO

        Function GetData(ByVal warehouse As String, ByVal product As String, ByVal pageNumber As String) As SttechDTO

        Function Save(ByVal sttech As SttechDTO) As Boolean

        Function Delete(ByVal warehouse As String, ByVal product As String, ByVal pageNumber As String) As Boolean

        Function Update(ByVal sttech As SttechDTO) As Boolean

        Function Exists(ByVal warehouse As String, ByVal product As String, ByVal pageNumber As String) As Boolean

    End Interface

End Namespace

Namespace Data.Sales

    Public Interface IOPCosmDAO
        Function GetData() As List(Of OPCosmDTO)

        Function GetData(ByVal costOfSales As String) As List(Of OPCosmDTO)

    End Interface

End Namespace

''' <summary>
''' Declared outside the namespaces; its five properties match the five parameters of the longer
''' GetNLCode, which returns Object rather than String.
''' </summary>
Public Interface IPONLAcc

    Function GetNLCode() As String

    Function GetNLCode(ByVal analysis1 As String, ByVal analysis2 As String, ByVal analysis3 As String, ByVal category As String, ByVal costCentre As String) As Object

    Property Analysis1() As String

    Property Analysis2() As String

    Property Analysis3() As String

    Property Category() As String

    Property CostCentre() As String

    Property InsertPOAnal() As Boolean

End Interface


#End Region
