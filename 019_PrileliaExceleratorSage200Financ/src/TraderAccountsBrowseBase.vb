' Base for trader account browses over any TraderForBrowseDTO type. ConfigureBrowse first ensures
' an item source through the overridable SetItemSource, then adds seven display columns, from
' account reference to balance, only once. Rows are keyed by account reference, and the browse
' reports support for V2 filter anticipation.
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Sage200.Finance.Browse


Namespace Prilelia.Excelerator.Sage200.Finance
    Public MustInherit Class TraderAccountsBrowseBase(Of T As TraderForBrowseDTO)
        Inherits TraderDownloadBrowseBase(Of T)

        ''' <summary>
        ''' Records that the columns were added, so configuring again does not duplicate them.
        ''' </summary>
        Private _isSet As Boolean
        ''' <summary>
        ''' Nothing in this class changes it, so the property returns True.
        ''' </summary>
        Private _SupportsV2FilterAnticipation As Boolean = True

        Protected Overrides Sub ConfigureBrowse()

            SetItemSource()
            If _isSet = False Then
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("A/C Ref.", Function(x) x.AccountReference))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Short Name", Function(x) x.ShortName))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Name", Function(x) x.AccountName))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Telephone", Function(x) x.Telephone))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Post Code", Function(x) x.Postcode))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Hold", Function(x) x.OnHold))
                ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(Of Object)("Balance", Function(x) x.Balance))
                _isSet = True
            End If

        End Sub


        Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean
            Get
                Return _SupportsV2FilterAnticipation
            End Get
        End Property

        ''' <summary>
        ''' Each row's primary column value is its account reference.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(ByVal dto As T) As String
            Return dto.AccountReference
        End Function

        ''' <summary>
        ''' Overridable so a subclass can supply its own item source; an existing one is kept, and a
        ''' new ItemSource(Of T) is made only when none is set.
        ''' </summary>
        Protected Overridable Sub SetItemSource()

            If ItemSource Is Nothing Then
                ItemSource = New ItemSource(Of T)()
            End If

        End Sub

    End Class
End Namespace
