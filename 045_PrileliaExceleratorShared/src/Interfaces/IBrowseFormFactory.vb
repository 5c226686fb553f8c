Namespace Prilelia.Excelerator.Shared.Interfaces
''' <summary>
'''   Creates the browse form for Excel.
''' </summary>
Public Interface IBrowseFormFactory
    ''' <summary>
    ''' Callers get a browse form without depending on its concrete type.
    ''' </summary>
    Function CreateBrowseForm() As IBrowseForm
End Interface
End Namespace
