Namespace Browse

    Public Class CreditDebitBrowse
        Inherits [Shared].BrowseCore.SimpleBrowseKeyValue

        Protected Overrides Sub AddValues()
            ValueList.Add(New [Shared].BrowseCore.BrowseKeyValueDTO("C", "Credit"))
            ValueList.Add(New [Shared].BrowseCore.BrowseKeyValueDTO("D", "Debit"))
            ' Neither's key is a single space, so picking it gives a blank character.
            ValueList.Add(New [Shared].BrowseCore.BrowseKeyValueDTO(" ", "Neither"))
        End Sub


    End Class

End Namespace
