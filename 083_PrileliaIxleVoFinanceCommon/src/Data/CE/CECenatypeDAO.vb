' Reads the cenatypem table, which holds a Valid value for each kind. GetData returns the row for
' a kind, and Exist reports whether that kind is present. Both results are cached in
' SageCompanyCache under keys built from the kind as passed.
Imports System
Imports System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Caching
Imports Spring.Data
Imports Spring.Data.Generic
Namespace Data.CE
Public Class CECenatypeDAO
    Inherits SageBaseDAO
    Implements ICECenatypeDAO

    Public Sub New()
        MyBase.New(SageModules.FIN)
    End Sub

    <CacheResult("SageCompanyCache", "'CeCenatypeDAO.Kind=' + #kind")>
    Function GetData(kind As String) As CeCenatypeDTO Implements ICECenatypeDAO.GetData
        ' Unlike the other single-row lookups, this one catches no EmptyResultDataAccessException,
        ' so an unknown kind raises instead of returning Nothing.
        Dim querystr As String = "select * from  " + FullTableName("cenatypem") + " where kind = '" + kind.Trim.Replace("'", "''") + "'"
        Return AdoTemplate.QueryForObject(Of CeCenatypeDTO)(CommandType.Text, querystr, New CeCenatypeRowMapper(Of CeCenatypeDTO)())
    End Function

    <CacheResult("SageCompanyCache", "#kind")>
    Function Exist(kind As String) As Boolean Implements ICECenatypeDAO.Exist
        ' Kind is used untrimmed here, while GetData trims it before querying.
        Dim querystr As String = String.Format("select count(*) from {0} where kind='{1}'", FullTableName("cenatypem"), Replace(kind, "'", "''"))
        Return CType(AdoTemplate.ExecuteScalar(CommandType.Text, querystr), Integer) > 0
    End Function

    Private Class CeCenatypeRowMapper(Of T As {CeCenatypeDTO})
        Implements IRowMapper(Of CeCenatypeDTO)


        ''' <summary>
        ''' Kind and Valid are read by ordinal as the first two columns of select *.
        ''' </summary>
        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CeCenatypeDTO Implements Spring.Data.Generic.IRowMapper(Of CeCenatypeDTO).MapRow
            Return New CeCenatypeDTO() With {
                .Kind = reader.GetString(0),
                .Valid = reader.GetString(1)}
        End Function
    End Class

End Class
End Namespace
