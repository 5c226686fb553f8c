' Holds one numbered line of note text for an account code, plus a one-character Y/N field for
' printing on the customer statement. The line number given to the constructors becomes
' ArrayOffset for IArrayElement. Only NoteText and StatementPos carry DataMember and DTOField
' attributes; AccountCode has neither.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.serialization

    Public Class NotesDTO
        Implements IArrayElement

        Public Property ArrayOffset As Integer Implements IArrayElement.ArrayOffset

        Public Property AccountCode() As String

        <DTOField("Customer Note", 70)> _
       <DataMember()> _
        Public Property NoteText() As String

        <DTOField("Print on Customer Statement (Y/N)", 1)> _
       <DataMember()> _
        Public Property StatementPos() As String

        Public Sub New(ByVal accountCode As String, ByVal lineNumber As Integer, ByVal noteText As String, _
                       ByVal statementPos As String)
            Me.AccountCode = accountCode
            Me.ArrayOffset = lineNumber
            Me.NoteText = noteText
            Me.StatementPos = statementPos
        End Sub

        ''' <summary>
        ''' Starts NoteText and StatementPos as empty strings rather than Nothing.
        ''' </summary>
        Public Sub New(ByVal accountCode As String, ByVal lineNumber As Integer)
            Me.New(accountCode, lineNumber, "", "")
        End Sub

        Public Sub New()
        End Sub
    End Class
