' Turns one joined result set of order headers and lines into a list of orders, each holding its
' own lines. ExtractData starts a new header DTO whenever order_no differs from the previous row.
' It maps every row, including the first row of each order, into a detail line attached to the
' current header.
Imports Spring.Data.Generic
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.DTO.Base

Public Class POOrderResultSetExtractor
    Implements IResultSetExtractor(Of List(Of POOrderDTO))

#Region " Properties "

    Private Property CurrentSageVersion() As Integer


#End Region

    Sub New(ByVal sageVersion As Integer)
        Me.CurrentSageVersion = sageVersion
    End Sub

    ''' <summary>
    ''' Rows must arrive grouped by order_no. Rows for orders A, A, B give two orders, with A
    ''' holding two lines, but A, B, A would give three orders. The reader must be a
    ''' NullMappingDataReader, since it is converted to one.
    ''' </summary>
    Public Function ExtractData(ByVal reader As System.Data.IDataReader) As System.Collections.Generic.List(Of POOrderDTO) Implements Spring.Data.Generic.IResultSetExtractor(Of System.Collections.Generic.List(Of POOrderDTO)).ExtractData
        Dim orderList As New List(Of POOrderDTO)
        Dim currentId As String = String.Empty
        Dim poRowMapper As New POOrderRowMapper
        Dim poDetailRowMapper As New PODetailRowMapper(CurrentSageVersion)
        Dim currentOrder As POOrderDTO = Nothing
        Dim nullMappingReader As NullMappingDataReader = reader

        While reader.Read()
            ' if the order number of this record differs from the current id, map a new Order object and read 
            ' it from the start of the row.
            Dim nextId As Object = nullMappingReader.GetString("order_no")
            If currentId <> nextId Then
                currentOrder = poRowMapper.MapRow(reader, 0)
                orderList.Add(currentOrder)
            End If

            ' Add lines to Detail List
            Dim poDetailDTO As PODetailDTO = poDetailRowMapper.MapRow(reader, 0)
            poDetailDTO.POOrderDTO = currentOrder
            currentOrder.PODetailDTOList.Add(poDetailDTO)

            currentId = nextId
        End While

        Return orderList
    End Function


End Class
