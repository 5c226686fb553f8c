Namespace Interfaces
''' <summary>
''' The Standard edition's own services that its loader offers on the ribbon: entering the
''' connection to the accounting system's database.
''' </summary>
Public Interface IStandardExceleratorServicesProvider
    Sub EnterConnection()
End Interface
End Namespace
