' Adds an error message list, error and warning flags, and an ignore-all-warnings switch to an
' editable business object.
Namespace Core
    Public Interface IMainBusinessObject
        Inherits IEditableBusinessObject

        Property ErrorList As List(Of ErrorMessageDTO)
        ReadOnly Property HasErrors As Boolean
        ReadOnly Property HasWarnings As Boolean
        ReadOnly Property HasWarningsNotIgnoredOrHandled As Boolean
        Property IgnoreAllWarnings As Boolean

    End Interface

End Namespace
