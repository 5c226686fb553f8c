' Contract choosing one ILicType item from a collection, blocking or through a Task.
Namespace NonEnterprise.LicType
Public Interface ILicTypeSelector
    Function SelectItem(Of T As ILicType)(items As ICollection(Of T)) As T
    Function SelectItemAsync(Of T As ILicType)(items As ICollection(Of T)) As Task(Of T)
End Interface
End Namespace
