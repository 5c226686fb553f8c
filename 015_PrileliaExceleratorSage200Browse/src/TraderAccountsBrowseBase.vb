' Provides the shared column layout for trader account browses over any trader-for-browse DTO
' type. ConfigureBrowse first ensures an item source exists through SetItemSource, then adds seven
' columns once: reference, short name, name, telephone, postcode, hold flag and balance.
' PrimaryColumnValue uses the account reference as each row's primary value. Derived browses call
' this ConfigureBrowse before adding their own columns.
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Browses

    Public MustInherit Class TraderAccountsBrowseBase(Of T As Prilelia.Sage200.Finance.Server.Types.TraderForBrowseDTO)
        Inherits [Shared].BrowseCore.SimpleBrowseBase(Of T)

#Region "Members"

        Private _isSet As Boolean

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub ConfigureBrowse()

            SetItemSource()

            ' The _isSet flag stops a repeated ConfigureBrowse from appending the seven columns
            ' again. A subclass adding its own columns needs a similar guard of its own.
            If (_isSet = False) Then

                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("A/C Ref.", Function(x) x.AccountReference))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Short Name", Function(x) x.ShortName))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Name", Function(x) x.AccountName))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Telephone", Function(x) x.Telephone))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Post Code", Function(x) x.Postcode))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Hold", Function(x) x.OnHold))
                Me.ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Balance", Function(x) x.Balance))

                _isSet = True

            End If

        End Sub

        Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

        ''' <summary>
        ''' Returns the account reference, the same value shown in the first column.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As T) As String

            Return dto.AccountReference

        End Function

        ''' <summary>
        ''' Overridable so a derived browse can provide a different source. An already assigned
        ''' source is never replaced.
        ''' </summary>
        Protected Overridable Sub SetItemSource()

            If Me.ItemSource Is Nothing Then Me.ItemSource = New [Shared].Forms.ItemSource(Of T)

        End Sub

#End Region

    End Class

End Namespace
