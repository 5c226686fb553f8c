' Specializes the string drop-down with a 70-unit column headed Year, in place of the default 40
' and Value.
Namespace UserControls
Public Class YearDropDown
    Inherits ListDropDown
    Protected Overrides ReadOnly Property ColumnWidth() As Double
        Get
            Return 70
        End Get
    End Property

    Protected Overrides ReadOnly Property ColumnHeading() As Object
        Get
            Return "Year"
        End Get
    End Property
End Class
End Namespace
