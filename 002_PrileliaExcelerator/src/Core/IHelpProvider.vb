Namespace Prilelia.Excelerator.Core

''' <summary>
''' Interface for the reading Help information
''' </summary>
Public Interface IHelpProvider


    ''' <summary>
    ''' The overload taking a control is the one Utilities.ShowHelp calls.
    ''' </summary>
    Sub ShowHelp(helpFile As String, navigationKey As String)
    Sub ShowHelp(control As System.Windows.Forms.Control, helpFile As String, navigationKey As String)
    Property DefaultHelpFile As String


End Interface
End Namespace
