' Defines an abstract browse over project item records showing code, title and path columns under
' a fixed caption. As in the project code browse, ConfigureBrowse ensures an item source exists
' before adding columns, and the _isDone flag limits column setup to the first call.
' PrimaryColumnValue returns the item code.
Namespace Prilelia.Excelerator.Sage200.Browses.ProjectAccounting

    Public MustInherit Class ProjectItems
        Inherits [Shared].BrowseCore.SimpleBrowseBase(Of Prilelia.Sage200.Finance.Server.Types.ProjectItemForBrowse)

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

            ' Guards against appending the three columns again when ConfigureBrowse runs more than
            ' once on the same instance.
            If (_isDone = False) Then

                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Project Item", Function(x) x.Code))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Title", Function(x) x.Title))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Path", Function(x) x.Path))

                Me.ItemSource.Caption = "Project Items"

                _isDone = True

            End If

        End Sub

        ''' <summary>
        ''' Only creates a source when none is assigned, so a source set earlier, for example by a
        ''' subclass, is left in place.
        ''' </summary>
        Protected Overridable Sub SetItemSource()

            If Me.ItemSource Is Nothing Then Me.ItemSource = New [Shared].Forms.ItemSource(Of Prilelia.Sage200.Finance.Server.Types.ProjectItemForBrowse)

        End Sub

        Protected Overrides Function PrimaryColumnValue(dto As Prilelia.Sage200.Finance.Server.Types.ProjectItemForBrowse) As String

            Return dto.Code

        End Function

#End Region

    End Class

End Namespace
