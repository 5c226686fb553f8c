' Describes a code split into elements: its structure string, per-element lengths and wildcard
' data, detail status, and helpers to validate, read and replace elements.
Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' Defines the base structure for code fields
''' with the basic fields standard to all structured
''' codes
''' </summary>
Public Interface IStructuredCode
    Property CodeStructure As String
    Property WildCardChar As String
    ReadOnly Property WildCardLevels(ByVal index As Short) As String

    ''' <summary>
    ''' Default makes ElementLengths the indexer, so for a structured code object c, c(2) reads the
    ''' length stored at index 2.
    ''' </summary>
    Default ReadOnly Property ElementLengths(ByVal index As Short) As Short
    ReadOnly Property LeadSectionLengths(ByVal index As Short) As Short
    ''' <summary>
    ''' CodeLength is read-only, while CodeLengthWithoutDashes can be set.
    ''' </summary>
    ReadOnly Property CodeLength As Short
    Property CodeLengthWithoutDashes As Short
    ReadOnly Property ElementsUsed As Short
    ReadOnly Property WildCardTemplate As String
    'True = detail code. False = non-detail code
    ReadOnly Property IsDetail As Boolean

    ''' <summary>
    ''' mustBeDetail defaults to True when omitted; the result is a String, not a Boolean.
    ''' </summary>
    Function ValidateCode(ByVal code As String, Optional ByVal mustBeDetail As Boolean = True) As String

    ''' <summary>
    ''' allowOverrun also defaults to True when omitted.
    ''' </summary>
    Function ReplaceElement(ByVal templateCode As String,
                            ByVal element As Integer, ByVal replaceWith As String,
                            Optional ByVal allowOverrun As Boolean = True) As String
    Function GetCodeElement(ByVal code As String, ByVal elementNo As Integer) As String
    Function IsDashAt(ByVal offset As Short) As Boolean
    Property AllowInsertOfDashes As Boolean
    Property Segments As String()
    Property TrailingElements As String()
    Sub ExtractSegments(ByVal code As String)
End Interface
