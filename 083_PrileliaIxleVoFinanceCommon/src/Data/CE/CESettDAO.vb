' Reads rows of the cesettm table, keyed by sett_category, each holding four days values and four
' percent values. Exist counts the rows that match. GetData maps the first match and GetAllData
' maps every row, both through BuildDTO. Nothing here is cached, and each catch block rethrows the
' exception unchanged.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework
Namespace Data.CE
Public Class CESettDAO
    Inherits SageBaseDAO
    Implements ICESettDAO

#Region "Constructors"
    Protected Sub New()
        MyBase.New(SageModules.AP)
    End Sub
#End Region

    Public Function Exist(ByVal settCategory As String) As Boolean Implements ICESettDAO.Exist
        Try
            Dim exists As Boolean
            Dim sql As String
            ' VB Trim removes both leading and trailing spaces, unlike the TrimEnd used by the
            ' other lookups. Quotes are doubled before the value goes into the SQL.
            sql = _
                "select count(*) from " & FullTableName("cesettm") _
                & " where sett_category = '" & Trim(settCategory).Replace("'", "''") & "'"
            ' The count comes back as an object and is converted with CInt; any count above zero
            ' means the category exists.
            exists = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, _
                       sql)) > 0
            Return exists
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function GetData(ByVal settCategory As String) As CESettDTO Implements ICESettDAO.GetData
        Try
            Dim sql As String
            sql = _
                "select * from " & FullTableName("cesettm") _
                & " where sett_category = '" & Trim(settCategory).Replace("'", "''") & "'"

            Dim Ds As DataSet = MyBase.GetData(sql)
            Dim CESettDTO As New CESettDTO
            ' With no match the caller gets a new, empty CESettDTO rather than Nothing. With
            ' several matches only the first row is used.
            If Ds.Tables(0).Rows.Count > 0 Then
                CESettDTO = BuildDTO(Ds.Tables(0).Rows(0))
            End If

            Return CESettDTO
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Copies the four days columns and four percent columns using late-bound conversion to the DTO
    ''' property types, and strips trailing padding from sett_category.
    ''' </summary>
    Private Function BuildDTO(ByVal row As DataRow) As CESettDTO
        Dim CESettDTO As New CESettDTO

        CESettDTO.Days1 = row("days1")
        CESettDTO.Days2 = row("days2")
        CESettDTO.Days3 = row("days3")
        CESettDTO.Days4 = row("days4")
        CESettDTO.Percent1 = row("percent1")
        CESettDTO.Percent2 = row("percent2")
        CESettDTO.Percent3 = row("percent3")
        CESettDTO.Percent4 = row("percent4")
        CESettDTO.SettCategory = row("sett_category").ToString.TrimEnd

        Return CESettDTO
    End Function

    Public Function GetAllData() As List(Of CESettDTO) Implements ICESettDAO.GetAllData
        Try
            Dim sql As String
            sql = _
                "select * from " & FullTableName("cesettm")

            Dim Ds As DataSet = MyBase.GetData(sql)
            Dim CeSettDTOlist As New List(Of CESettDTO)

            If Ds.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In Ds.Tables(0).Rows
                    CeSettDTOlist.Add(BuildDTO(row))
                Next
            End If

            ' An empty table gives an empty list, never Nothing.
            Return CeSettDTOlist
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
