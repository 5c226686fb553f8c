' Generic row mapper that creates a new T for each row and fills it through the inherited MapData,
' so every derived mapper reuses the base column mapping while returning its own DTO type.
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL

    Public MustInherit Class AccountCodeCommonMapper(Of T As {AccountCodeCommonDTO, New}) : Inherits BaseFinancialCodeMapper : Implements Spring.Data.Generic.IRowMapper(Of T)

#Region " Public Methods "

        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As T Implements Spring.Data.Generic.IRowMapper(Of T).MapRow
            Dim myDTO As New T

            ' CType requires the reader passed in to be a NullMappingDataReader; any other reader
            ' type throws an InvalidCastException here.
            Dim myReader As NullMappingDataReader = CType(reader, NullMappingDataReader)
            MapData(myDTO, myReader)

            Return myDTO
        End Function

#End Region

    End Class

End Namespace
