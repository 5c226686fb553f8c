' Extends the trader browse base with one column per analysis code label from the trader API, and
' loads its rows from that same API. TraderAPI must be assigned before ConfigureBrowse or GetData
' runs, because both call it directly.
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared.BrowseCore

Namespace Prilelia.Excelerator.Sage200.Browses

    Public Class TraderAccounts(Of TBrowse As Prilelia.Sage200.Finance.Server.Types.TraderForBrowseDTO)
        Inherits TraderAccountsBrowseBase(Of TBrowse)

        Public Delegate Sub InvokeExceleratorMethod(ByVal fromDownload As Boolean, ByVal customers As List(Of TBrowse))

        Private _isAnalysiColumnCreated As Boolean
        Public Property TraderAPI() As Prilelia.Sage200.Finance.Types.ITraderAPI
        Public Property ExceleratorMethodInvoker() As InvokeExceleratorMethod
        Public Property IsFromDownload() As Boolean

        Protected Overrides Sub ConfigureBrowse()
            MyBase.ConfigureBrowse()

            ' The analysis labels are fetched and their columns added only on the first
            ' configuration. Later calls keep the columns already in place.
            If Not _isAnalysiColumnCreated Then

                Dim analysisCodes = TraderAPI.GetAnalysisCodeLabels()
                For Each analysis In analysisCodes
                    Me.ItemSource.PropertiesToDisplay.Add(New [Shared].Forms.ColumnDetails() With {.Caption = analysis.FriendlyPropertyName, .BoundProperty = analysis.AnalysisCodePropertyName})
                Next
                _isAnalysiColumnCreated = True
            End If

            IsMultiSelectionAllowed = True
        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As TBrowse)

        End Sub

        Protected Overrides Function GetData() As IList(Of TBrowse)
            ' Cast throws if any returned trader is not a TBrowse. ToList materialises the list
            ' before it is returned.
            Return TraderAPI.GetTraders(False).Cast(Of TBrowse).ToList()
        End Function
    End Class

End Namespace
