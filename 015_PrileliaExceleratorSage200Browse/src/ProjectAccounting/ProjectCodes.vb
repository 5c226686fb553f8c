' Defines an abstract browse over project code records that creates its item source on demand and
' registers four display columns and a caption a single time. ConfigureBrowse calls SetItemSource
' first so the columns have a source to attach to. PrimaryColumnValue supplies each row's code as
' its primary column value.
Namespace Prilelia.Excelerator.Sage200.Browses.ProjectAccounting

    Public MustInherit Class ProjectCodes
        Inherits [Shared].BrowseCore.SimpleBrowseBase(Of Prilelia.Sage200.Finance.Server.Types.ProjectCodeForBrowse)

#Region "Members"

        Private _isDone As Boolean

#End Region

#Region "Constructors"

        Protected Sub New()

            ' No Op.

        End Sub

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub ConfigureBrowse()

            SetItemSource()

            ' Columns are added only on the first call. Without the flag, each reconfiguration
            ' would append another copy of all four columns and reset the caption.
            If (_isDone = False) Then

                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Project Code", Function(x) x.Code))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Title", Function(x) x.Title))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Status", Function(x) x.Status))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Percentage (%)", Function(x) x.Percentage))

                Me.ItemSource.Caption = "Project Codes"

                _isDone = True

            End If

        End Sub

        Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

        Protected Overrides Function PrimaryColumnValue(dto As Prilelia.Sage200.Finance.Server.Types.ProjectCodeForBrowse) As String

            Return dto.Code

        End Function

        ''' <summary>
        ''' A subclass can override this to supply its own item source. An existing source is kept,
        ''' so ConfigureBrowse can call this on every pass without discarding columns already added.
        ''' </summary>
        Protected Overridable Sub SetItemSource()

            If Me.ItemSource Is Nothing Then Me.ItemSource = New [Shared].Forms.ItemSource(Of Prilelia.Sage200.Finance.Server.Types.ProjectCodeForBrowse)

        End Sub

#End Region

    End Class

End Namespace
