Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace PR


    ''' <summary>
    ''' Project browse listing code and description, with multi-selection on.
    ''' </summary>
    Public MustInherit Class ProjectsBase

        Inherits SimpleBrowseBase(Of PRProjectDTO)

        ''' <summary>
        ''' Sets up a browse over PRProjectDTO rows that lists each project's code and description
        ''' under a "Project Codes" caption, with several rows selectable at once. The constructor
        ''' hands its parameters straight to SimpleBrowseBase, and derived classes complete it.
        ''' </summary>
        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Builds the column list before giving it to ItemSource, then switches on multi-selection
        ''' and sets the caption.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()

            Dim propList As New List(Of ColumnDetails)
            ' Each column pairs its header text with a lambda that reads that value from a row, so
            ' columns show in the order they are added.
            propList.Add(ColumnFactory.Create("Project Code", Function(x As PRProjectDTO) x.ProjectCode))
            propList.Add(ColumnFactory.Create("Description", Function(x As PRProjectDTO) x.Description))
            ItemSource.PropertiesToDisplay = propList

            ' Several projects may be picked in one browse.
            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Project Codes"
            ItemSource.PropertiesToDisplay = propList
        End Sub

    End Class

End Namespace
