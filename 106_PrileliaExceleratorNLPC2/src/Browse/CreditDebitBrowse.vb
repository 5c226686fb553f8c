' Supplies a fixed key/value browse of credit/debit indicators: C for credit, D for debit, and a
' single space for neither.
Namespace Browse

    Public Class CreditDebitBrowse
        Inherits SimpleBrowseKeyValue

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub AddValues()
            ValueList.Add(New CodeAndNameDTO("C", "Credit"))
            ValueList.Add(New CodeAndNameDTO("D", "Debit"))
            ValueList.Add(New CodeAndNameDTO(" ", "Neither"))
        End Sub


    End Class

End Namespace
