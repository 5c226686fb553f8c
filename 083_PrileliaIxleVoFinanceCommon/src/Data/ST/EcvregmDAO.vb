' Reads rows of the ecvregm table for the ST module. The parameterless GetData lists every row,
' and the other overload fetches the row whose ec_state equals the given value. Both select the
' same four columns and share one mapper, and neither is cached.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data.Common
Imports Prilelia.API.Framework.Data

Namespace Data.ST
Public Class EcvregmDAO
    Inherits SageBaseDAO
    Implements IEcvregmDAO

    Protected Sub New()
        MyBase.New(SageModules.ST)
    End Sub

    Protected ReadOnly Property TableName() As String
        Get
            Return FullTableName("ecvregm")
        End Get
    End Property

    Public Function GetData() As IList(Of EcvregmDTO) Implements IEcvregmDAO.GetData
        Dim SQL = "select ec_state,ec_country,intrastat_country,description from " & TableName()

        Return AdoTemplate.QueryWithRowMapper(Of EcvregmDTO) _
            (CommandType.Text, SQL, New EcvregmRowMapper())
    End Function

    Public Function GetData(ecVATReg As String) As EcvregmDTO Implements IEcvregmDAO.GetData
        ' The value is not trimmed; only its quotes are doubled. QueryForObject needs exactly one
        ' row and nothing here catches its exception, so an unknown state throws.
        Dim SQL As String = "select ec_state,ec_country,intrastat_country,description from " & TableName & " where ec_state = '" & Replace(ecVATReg, "'", "''") & "'"
        Return AdoTemplate.QueryForObject(Of EcvregmDTO)(CommandType.Text, SQL, New EcvregmRowMapper())
    End Function


    ''' <summary>
    ''' Maps by column name and needs a NullMappingDataReader, or the cast throws.
    ''' </summary>
    Private Class EcvregmRowMapper
        Implements IRowMapper(Of EcvregmDTO)

        Public Function MapRow(reader As System.Data.IDataReader, rowNum As Integer) As EcvregmDTO Implements Spring.Data.Generic.IRowMapper(Of EcvregmDTO).MapRow
            Dim nullMappingReader = DirectCast(reader, NullMappingDataReader)
            Return New Finance.Types.EcvregmDTO With { _
                .ECState = nullMappingReader.GetString("ec_state"), _
                .ECCountry = nullMappingReader.GetString("ec_country"), _
                .IntrastatCountry = nullMappingReader.GetString("intrastat_country"), _
                .Description = nullMappingReader.GetString("description") _
            }
        End Function


    End Class
End Class
End Namespace
