' Offers a fixed two-row choice, Y or N with descriptions, by filling ValueList and supplying the
' caption and column headings.
Namespace Prilelia.Excelerator.[Shared].BrowseCore

    Public Class YesNoBrowse
        Inherits AdvBrowseKeyValue

        ''' <summary>
        ''' The order of these Add calls sets the row order.
        ''' </summary>
        Protected Overrides Sub AddValues()
            ValueList.Add(New BrowseKeyValueDTO("Y", "Yes"))
            ValueList.Add(New BrowseKeyValueDTO("N", "No"))
        End Sub

        Protected Overrides ReadOnly Property BrowseCaption As String = "Select Y or N"
        Protected Overrides ReadOnly Property FirstColumnHeading As String = "Y or N"
        Protected Overrides ReadOnly Property SecondColumnHeading As String = "Description"

    End Class

End Namespace
