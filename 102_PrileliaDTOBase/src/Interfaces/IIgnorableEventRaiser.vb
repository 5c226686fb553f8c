Namespace Interfaces
    ''' <summary>
    ''' A validator or API whose warnings may be ignored; a validator group skips one on an
    ''' unchanged, non-new DTO unless RunIfNotDirty is True.
    ''' </summary>
    Public Interface IIgnorableEventRaiser
        ReadOnly Property RunIfNotDirty As Boolean
    End Interface
End Namespace
