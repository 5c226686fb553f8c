''' <summary>
''' Declares a parameterless callback signature with no return value.
''' </summary>
Public Delegate Sub DemoLicenceExceededDelegate()
