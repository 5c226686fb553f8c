' Browse dialog for a single nominal code or short code, backed by two item sources that are
' filled from the injected FinanceBrowseAPI each time GetData runs. Typed text filters each source
' by a substring match on its code. When the user picks a result, the base class copies it into
' the target row, and this class then writes the result's description into the Description column,
' but only if the sheet has that range.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.IxleVo.Browse
Imports Prilelia.Excelerator.IxleVo.Browse.GL
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports System.Collections.Generic
Imports System.Linq
Imports Prilelia.Excelerator.MetaData

Namespace Browse
    Public Class NominalCodeBrowse : Inherits NominalAndShortCodesToRangeBase

        ''' <summary>
        ''' Injected dependency; it must be set before GetData runs, because GetData calls it
        ''' directly.
        ''' </summary>
        <Dependency>
        Public Property FinanceBrowseAPI As IBudgetActualsBrowseAPI

        ''' <summary>
        ''' The base configuration runs first so this override wins and multi-selection stays
        ''' disabled.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            MyBase.ConfigureBrowse()
            Me.IsMultiSelectionAllowed = False
        End Sub

        ''' <summary>
        ''' The list order, nominal codes then short codes, is the order the sources are handed back
        ''' to the browse.
        ''' </summary>
        Protected Overrides Function GetData() As List(Of IItemSource)
            NLItemSource.Items = FinanceBrowseAPI.GetNominalCodes()
            ShortcodeItemSource.Items = FinanceBrowseAPI.GetShortCodes()

            Return New List(Of IItemSource) From {
                NLItemSource,
                ShortcodeItemSource
            }
        End Function

        ''' <summary>
        ''' After the base copy, the description is also written into the same row.
        ''' </summary>
        Public Overrides Sub CopyResult(
                useIndex As Integer,
                resultSet As NLShortCodeDTO)

            MyBase.CopyResult(useIndex, resultSet)

            PutDescriptionValue(resultSet.Description, useIndex)
        End Sub

        Public Overrides Sub CopyResult(
                useIndex As Integer,
                resultSet As PostingCodeDownloadDTO)

            MyBase.CopyResult(useIndex, resultSet)

            PutDescriptionValue(resultSet.Description, useIndex)
        End Sub

        Protected Overrides Function FilterRecord(
                value As String,
                checkValueInItems As IList(Of NLShortCodeDTO)
        ) As IList
            ' The typed value is trimmed and matched as a substring; " 40 " matches short code
            ' "4010".
            Return (From entry In checkValueInItems
                    Where entry.ShortCode.Contains(value.Trim())
                    Select entry).ToList()
        End Function

        Protected Overrides Function FilterRecord(
                value As String,
                checkValueInItems As IList(Of PostingCodeDownloadDTO)
        ) As IList
            ' Same trimmed substring match, applied to Code; "10" matches "4010" and "1000".
            Return (From entry In checkValueInItems
                    Where entry.Code.Contains(value.Trim())
                    Select entry).ToList()
        End Function

        Private Sub PutDescriptionValue(
                description As String,
                useIndex As Integer)

            ' Writing is skipped when the cached range group has no Description range, so sheets
            ' without that column are left unchanged.
            If RangeGroupStatusCache.GetData().PropertyExists(Of BudgetActualsDTO)(Function(x) x.Description) Then
                SpreadsheetIOAPI.PutValue(Of BudgetActualsDTO)(
                    useIndex,
                    Function(x) x.Description,
                    description
                )
            End If

        End Sub
    End Class
End Namespace
