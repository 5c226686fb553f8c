Namespace Core
    ''' <summary>
    ''' An implementer must also supply the members of IBusinessObjectWithSource. Every property
    ''' here, including the state flags, is read-write.
    ''' </summary>
    Public Interface IEditableBusinessObject
        Inherits IBusinessObjectWithSource

        Property IsDirty As Boolean
        Property IsValid As Boolean
        Property IsDeleted As Boolean
        Property IsNew As Boolean
        Property IsSavable As Boolean
        Property IsSaved As Boolean
        Property OurID As Integer

        ''' <summary>
        ''' BusinessListBase calls this on every Add, AddRange and AddChild.
        ''' </summary>
        Sub SetParent(ByVal parentList As IParentList)
        ''' <summary>
        ''' Settable, so the whole child list can be replaced, not only filled.
        ''' </summary>
        Property Children As IChildrenList
        Function GetMainDTOs() As List(Of MainBusinessDTO)

        Property IgnoreWarnings As WarningsResponsesList

        Function FindSourceID2Recursive(ByVal sourceID2 As Guid) As BusinessDTO
    End Interface

End Namespace
