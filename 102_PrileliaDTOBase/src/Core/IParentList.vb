' Lets a list of editable objects remove a child, take a finished child edit and hold its owner.
Namespace Core
    Public Interface IParentList

        Sub RemoveChild(child As IEditableBusinessObject)
        Sub ApplyEditChild(child As IEditableBusinessObject)
        Sub SetParent(parent As IEditableBusinessObject)
        ReadOnly Property Parent As IEditableBusinessObject
    End Interface
End Namespace
