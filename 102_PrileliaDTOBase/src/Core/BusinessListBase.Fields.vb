Namespace Core

    ''' <summary>
    ''' The state behind BusinessListBase's properties.
    ''' </summary>
    Partial Public MustInherit Class BusinessListBase(Of TChild As IEditableBusinessObject)

        Private _deletedList As List(Of TChild)
        Private _parent As IEditableBusinessObject
        Private _IsChild As Boolean

    End Class

End Namespace
