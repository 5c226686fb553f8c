Imports Prilelia.IxleVo.Common.Core


''' <summary>
''' Couple of notes:
''' 1. It is assumed some validation of the codestructure has already been done. Edit checks in a service don't provide big an issue
'''    as user uis tyipcally prevent invalid input.
''' <remarks>
''' Helper class for structured codes.  Main purpose is to return the 'effective' code as a table used for account sets.  
''' So all temporary structured codes 
''' e.g.
''' an account set can only allow WW-XX-YY 
''' but a transaction can be entered with ww--zz. 
''' For summary reports etc this complete code ww-??-zz replaces ?? in required position with spaces or actual characters? Think it needs % for wildcard.
''' </remarks>
Public Class StructuredCode : Inherits SageBusinessObject : Implements IStructuredCode


  ' Trial to see if global default wildcard character of _ is ok
  Protected Overridable ReadOnly Property MaxCodeLength() As Short
    Get
      ' Structures whose total length, dashes included, is over this are rejected by
      ' SetElements. The expense and revenue subclasses raise it to 20.
      Return 16
    End Get
  End Property

  Public ReadOnly Property ElementLengths(index As Short) As Short Implements IStructuredCode.ElementLengths
    Get
      Return _ElementLengths(index)
    End Get
  End Property
  ''' <summary>
  ''' Five slots (0 to 4), so at most five elements are read from the structure. Unused slots stay
  ''' 0.
  ''' </summary>
  Private ReadOnly _ElementLengths(4) As Short

  Public ReadOnly Property LeadSectionLengths(index As Short) As Short Implements IStructuredCode.LeadSectionLengths
    Get
      Return _LeadSectionLengths(index)
    End Get
  End Property
  ''' <summary>
  ''' Cumulative end offset of each element, dashes counted. Each value is also the offset of the
  ''' dash that follows. Only slots 0 to 4 are filled, so the sixth stays 0.
  ''' </summary>
  Private ReadOnly _LeadSectionLengths(5) As Short

  Public ReadOnly Property CodeLength As Short Implements IStructuredCode.CodeLength
    Get
      Return _CodeLength
    End Get
  End Property
  Private _CodeLength As Short

  ' The code length sans the '-' characters
  Public Property CodeLengthWithoutDashes As Short Implements IStructuredCode.CodeLengthWithoutDashes
    Get
      Return _CodeLengthWithoutDashes
    End Get
    Set(value As Short)
      _CodeLengthWithoutDashes = value
    End Set
  End Property
  Private _CodeLengthWithoutDashes As Short

  ' For the case of having '-' characters inserted into the code
  Public Property AllowInsertOfDashes As Boolean Implements IStructuredCode.AllowInsertOfDashes
    Get
      Return _AllowInsertOfDashes
    End Get
    Set(value As Boolean)
      _AllowInsertOfDashes = value
    End Set
  End Property
  Private _AllowInsertOfDashes As Boolean

  Public ReadOnly Property ElementsUsed() As Short Implements IStructuredCode.ElementsUsed
    Get
      Return _ElementsUsed
    End Get
  End Property
  Private _ElementsUsed As Short

  Public Property CodeStructure As String Implements IStructuredCode.CodeStructure

  ' Mechanisms to handle '%' wildcard character used in sql like queries and other functions
  ' where a given location should be 'ignored' for the pupose of the function e.g. validation of 
  ' a structured code.
  ' Now has no meaning for Odbc drivers which use '_' as wildcard character.
  ''' <summary>
  ''' If the structured code has coupling rules then the code can influence the appropriate level even though not yet fully entered.
  ''' This creates a string similar to the entered code but containing spaces if they are waiting to be entered.
  ''' The template is intended to be used for validation and other processing.
  ''' </summary>
  ''' <param name="templateCode">The code as entered. If shorter than the structure allows this is extended with spaces to the required length for use in validation</param>
  ''' <param name="element">The base level of the code element  to be potentially influenced</param>
  ''' <param name="replaceWith">The code entered at the 'master' element &amp; to be overwritten from that element into the 'slave' at this element</param>
  ''' <returns>Returns the code necessary to intiate a refresh of an account list.</returns>
  Public Overridable Function ReplaceElement(templateCode As String, element As Integer, ByVal replaceWith As String, Optional ByVal allowOverrun As Boolean = True) As String Implements IStructuredCode.ReplaceElement
    ' Both inputs lose trailing spaces, so the result is never longer than the trimmed template.
    ' Because replaceWith now ends on a non-space, any run of spaces in it is followed by a real
    ' character, which keeps the skip loop below in range.
    Dim result As String = templateCode.TrimEnd()
    replaceWith = replaceWith.TrimEnd()

    If element > ElementsUsed - 1 Or element < 0 Then
      Throw New ArgumentException("Invalid element:" & element)
    End If
    If String.IsNullOrEmpty(replaceWith) Then
      Throw New ArgumentException("Invalid replaceWith option:" & replaceWith)
    End If

    ' Start just past the dash after the previous element. For structure 3-2-4, element 1 starts
    ' at 4 and element 2 at 7.
    Dim startIndex As Integer = If(element = 0, 0, LeadSectionLengths(element - 1) + 1)
    Dim codeChars As Char() = CType(result, Char())
    Dim replaceIndex As Integer = 0
    For codeIndex As Integer = startIndex To codeChars.Length - 1
      Dim codeChar As Char = codeChars(codeIndex)
      ' AndAlso binds tighter than OrElse. The walk stops at a dash if overrun is off or nothing
      ' has been consumed yet, and stops once replaceWith is used up. With overrun on, it
      ' continues past dashes after the first character is consumed.
      If codeChar = "-" AndAlso (Not allowOverrun Or replaceIndex = 0) OrElse replaceIndex > replaceWith.TrimEnd().Length - 1 Then
        Exit For
      End If

      ' Only '?' positions take characters from replaceWith. A dash matched by a dash consumes
      ' one character; any other template character is kept and consumes nothing.
      Dim replaceChar As Char = replaceWith(replaceIndex)
      If replaceChar = "-" And codeChar = "-" Then
        replaceIndex += 1
      ElseIf codeChar = "?" Then
        ' Spaces in replaceWith are placeholders: they are skipped so the next real character
        ' fills this '?'.
        While replaceChar = " "
          replaceIndex += 1
          replaceChar = replaceWith(replaceIndex)
        End While
        codeChars(codeIndex) = replaceChar
        replaceIndex += 1
      End If
    Next

    result = New String(codeChars)
    Return result
  End Function


  ''' <summary>
  ''' Order matters. Lengths must be parsed before lead sections are summed, and the template is
  ''' built only once the total length is known to be from 1 to MaxCodeLength. This runs from the
  ''' constructor, so an invalid structure makes construction throw ApplicationException.
  ''' </summary>
  Protected Sub SetElements()
    ExtractElementLengths()
    CalculateLeadSectionLengths()

    If _CodeLength <= 0 Then
      Throw New ApplicationException(String.Format("Code structure {0} is invalid - length is too short", CodeStructure))
    ElseIf _CodeLength > MaxCodeLength Then
      Throw New ApplicationException(String.Format("Code structure {0} is invalid - length {1} is greater than maximum {2}", CodeStructure, _CodeLength, MaxCodeLength))
    Else
      BuildWildCardTemplate()
    End If
  End Sub

  ''' <summary>
  ''' Only supports a maximum if 5 elements & a maximum of 9 characters per element. 
  ''' No restriction is currently enforced regarding length of structure
  ''' </summary>
  Protected Sub ExtractElementLengths()
    ' Elements beyond the fifth are ignored. A blank element leaves its slot unchanged, and CInt
    ' throws on non-numeric text. For example, 3-2-4 gives 3, 2, 4, 0, 0.
    Dim elements As String() = CodeStructure.Split("-")
    For idx As Short = 0 To 4
      If idx < elements.Length Then
        If Not String.IsNullOrWhiteSpace(elements(idx)) Then
          _ElementLengths(idx) = CInt(elements(idx))
        End If
      Else
        _ElementLengths(idx) = 0
      End If
    Next
  End Sub
  ''' <summary>
  ''' For 3-2-4: lead lengths 3, 6, 11; CodeLength 11; CodeLengthWithoutDashes 9; ElementsUsed 3,
  ''' which is the position of the last non-zero element plus one.
  ''' </summary>
  Protected Sub CalculateLeadSectionLengths()
    _CodeLength = 0
    _CodeLengthWithoutDashes = 0

    For idx = 0 To 4
      If _ElementLengths(idx) <> 0 Then
        _ElementsUsed = idx + 1
        If idx = 0 Then
          _LeadSectionLengths(idx) = _ElementLengths(idx)
          _CodeLength += _ElementLengths(idx)
        Else
          _LeadSectionLengths(idx) = _ElementLengths(idx) + _LeadSectionLengths(idx - 1) + 1 ' the +1 allows for the '-' char
          _CodeLength += (_ElementLengths(idx) + 1) ' the +1 allows for the '-' char
        End If
        _CodeLengthWithoutDashes += _ElementLengths(idx)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Read when the constructor builds the template, and only its first character is used.
  ''' Changing it later does not rebuild WildCardTemplate or WildCardLevels.
  ''' </summary>
  Public Property WildCardChar As String = "_" Implements IStructuredCode.WildCardChar


  ''' <summary>
  ''' Each level holds the template up to and including that element. For 3-2-4 they are ___,
  ''' ___-__ and ___-__-____. Unused levels are empty.
  ''' </summary>
  Private ReadOnly _WildCardLevels(4) As String
  ''' <summary>
  ''' Template 
  ''' </summary>
  Public ReadOnly Property WildCardLevels(index As Short) As String Implements IStructuredCode.WildCardLevels
    Get
      Return _WildCardLevels(index)
    End Get
  End Property
  Private _WildCardTemplate As String
  Public ReadOnly Property WildCardTemplate As String Implements IStructuredCode.WildCardTemplate
    Get
      Return _WildCardTemplate
    End Get
  End Property

  Private _IsDetail As Boolean
  Public ReadOnly Property IsDetail() As Boolean Implements IStructuredCode.IsDetail
    Get
      Return _IsDetail
    End Get
  End Property

  ''' <summary>
  ''' This holds the code element possibly without the '-' characters for externally stored codes 
  ''' from previous system.
  ''' </summary>
  Public Property Segments As String() Implements IStructuredCode.Segments

  Private _TrailingElements(4) As String
  ''' <summary>
  ''' All characters following the corresponding element of the code structure. This can be to the end of the code.
  ''' </summary>
  ''' <remarks>This can be to the end of the code.</remarks>
  Public Property TrailingElements As String() Implements IStructuredCode.TrailingElements
    Get
      Return _TrailingElements
    End Get
    Set(value As String())
      _TrailingElements = value
    End Set
  End Property

  ''' <summary>
  ''' Code like a transaction code must be full length. This code validates the length, the code after removing the '-' characters and populates a version
  ''' of the code that is the same length as the code structure with each '-' character where expected. It also sets the IsDetail and Segments 
  ''' properites.
  ''' </summary>
  Public Function ValidateCode(code As String, Optional mustBeDetail As Boolean = True) As String Implements IStructuredCode.ValidateCode
    ' Lengths are measured with trailing spaces removed. IsDetail is reset first, so a throw
    ' leaves it False.
    Dim lengthOfInput = code.TrimEnd.Length
    Dim dashesNeedToBeAdded As Boolean = False
    _IsDetail = False

    ' No dashes typed and insertion allowed. A detail code must have the undashed length; a
    ' partial code must end on an element boundary. For 3-2-4 that means length 9, or 3, 5 or 9.
    If Me.AllowInsertOfDashes And Not code.Contains("-") Then
      If mustBeDetail Then
        If lengthOfInput <> CodeLengthWithoutDashes Then Throw New CodeStructureInvalidLengthException(code)
      Else
        Dim SumValidLengths = 0
        Dim onValidElementLength = False
        For idx = 0 To Me.ElementsUsed - 1
          SumValidLengths += Me.ElementLengths(idx)
          If lengthOfInput = SumValidLengths Then
            onValidElementLength = True
            Exit For
          End If
        Next
        If Not onValidElementLength Then
          Throw New CodeStructureInvalidLengthException(code)
        End If
      End If

      dashesNeedToBeAdded = True
    Else
      ' Here the code has dashes or insertion is off. A detail code must match the full dashed
      ' length, unless insertion is allowed and it has the undashed length. Partial codes are
      ' checked only by the dash positions below.
      If mustBeDetail And Not (CodeLength = lengthOfInput) Then
        If AllowInsertOfDashes And lengthOfInput = CodeLengthWithoutDashes Then
          ' this is fine
        Else
          Throw New CodeStructureInvalidLengthException(code)
        End If
      End If
    End If

    Dim normalisedCode As String = String.Empty
    Dim structuredCodeIndex As Short = 0
    ' Without insertion the code is returned as passed, trailing spaces included.
    If Not dashesNeedToBeAdded Then
      normalisedCode = code
    End If
    ' structuredCodeIndex follows the dashed layout and takes an extra step for each inserted
    ' dash. For 3-2-4, ABCDEFGHI becomes ABC-DE-FGHI.
    For searchCodeIndex = 0 To lengthOfInput - 1
      Dim isDashRequired As Boolean = IsDashAt(structuredCodeIndex)
      Dim searchCodeChar As Char = code(searchCodeIndex)

      If dashesNeedToBeAdded Then
        If isDashRequired Then
          normalisedCode += "-"
          structuredCodeIndex += 1
        End If
        normalisedCode += searchCodeChar
      Else
        ' can validate dashes only if they don't have to be inserted
        If isDashRequired And searchCodeChar <> "-" Or Not isDashRequired And searchCodeChar = "-" Then
          Throw New CodeStructureException("Invalid structured code:" + code, code)
        End If
      End If
      structuredCodeIndex += 1
    Next

    ExtractSegments(normalisedCode)
    ' True only when the normalised code, trailing spaces aside, has the full dashed length.
    _IsDetail = normalisedCode.TrimEnd().Length = CodeLength
    Return normalisedCode
  End Function


  ''' <summary>
  ''' Segments holds the dash-separated parts. TrailingElements(n) holds everything after element
  ''' n, so ABC-DE-FGHI gives DE-FGHI and FGHI. The last used slot, and slots beyond a short code,
  ''' stay empty.
  ''' </summary>
  Public Sub ExtractSegments(code As String) Implements IStructuredCode.ExtractSegments
    For i = 0 To 4
      _TrailingElements(i) = String.Empty
    Next

    _Segments = code.Split("-")

    For idx = 1 To ElementsUsed - 1
      Dim i = LeadSectionLengths(idx - 1) + 1
      If i < code.Length Then
        _TrailingElements(idx - 1) = code.Substring(i)
      End If
    Next
  End Sub

  Public Function IsDashAt(offset As Short) As Boolean Implements IStructuredCode.IsDashAt
    For i = 0 To 4
      ' Zero entries are skipped, so offset 0 is never a dash. The last used entry equals
      ' CodeLength, one past the final character.
      If LeadSectionLengths(i) <> 0 And offset = LeadSectionLengths(i) Then
        Return True
      End If
    Next
    Return False
  End Function

  Protected Sub BuildWildCardTemplate()
    _WildCardTemplate = String.Empty
    For idx As Integer = 0 To 4
      If _ElementLengths(idx) <> 0 Then
        Dim level As String = New String(CChar(WildCardChar), CInt(_ElementLengths(idx)))
        If idx > 0 Then
          _WildCardTemplate += "-"
        End If
        _WildCardTemplate += level
        _WildCardLevels(idx) = _WildCardTemplate
      Else
        _WildCardLevels(idx) = String.Empty
      End If
    Next
  End Sub

  Public Function GetCodeElement(code As String, elementNo As Integer) As String Implements IStructuredCode.GetCodeElement
    If (elementNo >= Me.ElementsUsed) Then Throw New ArgumentException("Invalid elementNo argument - higher than elements available")
    Return code.Substring(If(elementNo = 0, 0, Me.LeadSectionLengths(CShort(elementNo - 1)) + 1), CInt(Me.ElementLengths(CShort(elementNo))))
  End Function

  ''' <summary>
  ''' Temporary during development
  ''' </summary>
  Public Sub New()
  End Sub
  ''' <summary>
  ''' Everything is computed once here. Setting CodeStructure afterwards does not re-parse it.
  ''' </summary>
  Public Sub New(codeStructure As String)
    _CodeStructure = codeStructure
    SetElements()
  End Sub
  Public Sub New(codeStructure As String, allowInsertOfDashes As Boolean)
    Me.New(codeStructure)
    ' Set after SetElements, which does not read it.
    _AllowInsertOfDashes = allowInsertOfDashes
  End Sub
End Class

Public Class CodeStructureInvalidLengthException : Inherits CodeStructureException
  Public Sub New(code As String)
    MyBase.New("Invalid length code:" + code, code)
  End Sub
End Class

''' <summary>
''' The offending code is kept in Data under the key Code.
''' </summary>
Public Class CodeStructureException : Inherits ApplicationException
  Sub New(message As String, code As String)
    MyBase.New(message)
    MyBase.Data.Add("Code", code)
  End Sub
End Class
Public Class ReplaceElementException : Inherits CodeStructureException
  Sub New(message As String, code As String)
    MyBase.New(message, code)
  End Sub
End Class

''' <summary>
''' Same rules as StructuredCode, but structures may be up to 20 characters.
''' </summary>
Public Class PRExpenseCodeStructure : Inherits StructuredCode
  Protected Overrides ReadOnly Property MaxCodeLength() As Short
    Get
      Return 20
    End Get
  End Property

  Public Sub New(codeStructure As String)
    MyBase.New(codeStructure)
  End Sub
End Class

Public Class PRRevenueCodeStructure : Inherits StructuredCode
  Protected Overrides ReadOnly Property MaxCodeLength() As Short
    Get
      Return 20
    End Get
  End Property

  Public Sub New(codeStructure As String)
    MyBase.New(codeStructure)
  End Sub

End Class
