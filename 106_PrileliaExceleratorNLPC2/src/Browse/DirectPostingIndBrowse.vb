' Offers a fixed advanced key/value browse for choosing a direct posting indicator, with its own
' caption and a first column headed Value.
Namespace Browse

    Public Class DirectPostingIndBrowse
        Inherits AdvBrowseKeyValue

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides ReadOnly Property BrowseCaption() As String
            Get
                Return "Select a direct posting indicator"
            End Get
        End Property

        Protected Overrides ReadOnly Property FirstColumnHeading() As String
            Get
                Return "Value"
            End Get
        End Property

        ''' <summary>
        ''' ValueList receives the codes in this order: Y for yes, N for no, G for group.
        ''' </summary>
        Protected Overrides Sub AddValues()
            ValueList.Add(New CodeAndNameDTO("Y", "Yes"))
            ValueList.Add(New CodeAndNameDTO("N", "No"))
            ValueList.Add(New CodeAndNameDTO("G", "Group"))
        End Sub

    End Class

End Namespace
