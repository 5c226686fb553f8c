Imports Prilelia.API.Types.Interfaces

''' <summary>
''' The business API of a Sage 200 module: save and validate from IBusinessAPI, plus the module's
''' enquiry right.
''' </summary>
Public Interface IS200BusinessAPI
    Inherits IBusinessAPI

    Function CanEnquire() As Boolean

End Interface
