' Converts account notes between one free-text string and numbered NotesDTO lines. SplitNotes
' breaks the text into lines no longer than maxLength and numbers them from 1 in ArrayOffset.
' Merged sorts lines by ArrayOffset and joins them with single spaces, so text split at word
' boundaries comes back with its words in order.
Imports System.Text
Imports Prilelia.IxleVo.Finance.Types.DTO

Namespace Validation.Account.Utility
    Public Class NotesUtils

        ''' <summary>
        ''' notes and accountCode must not be Nothing, because both are read without a check. Text
        ''' of maxLength characters or fewer becomes one trimmed line.
        ''' </summary>
        Public Shared Function SplitNotes(notes As String, accountCode As String, statementPos As Char,
                                          maxLength As Integer) As IList(Of NotesDTO)
            Dim parsedNotes As List(Of NotesDTO) = New List(Of NotesDTO)
            Dim lineNumber As Integer = 1
            Dim arrayNotes As String()
            If notes.Length > maxLength Then
                ' Apostrophes stay as typed: the notes DAOs pass the text as a parameter.
                Dim noteSpace As String = String.Empty
                ' Text with spaces is packed word by word after each CR-LF pair becomes a space.
                ' Text without spaces is first cut into maxLength chunks: 25 characters with
                ' maxLength 10 gives chunks of 10, 10 and 5.
                If InStr(notes, " ") > 0 Then
                    ' Notes contains spaces
                    Dim flatNotes As String = notes.Replace(vbCrLf, " ")
                    ' Split note into array of words
                    arrayNotes = flatNotes.Split(" "c)
                Else
                    ' Notes contains no spaces, split prior to max length
                    Dim chunks As New List(Of String)
                    For i As Integer = 0 To notes.Length - 1 Step maxLength
                        If Len(notes.Substring(i)) < maxLength Then
                            chunks.Add(notes.Substring(i))
                        Else
                            chunks.Add(notes.Substring(i, maxLength))
                        End If
                    Next
                    arrayNotes = chunks.ToArray
                End If
                Dim lastWordPos As Integer = arrayNotes.Length - 1
                For i As Integer = 0 To arrayNotes.Length - 1
                    noteSpace = String.Empty
                    For j As Integer = i To arrayNotes.Length - 1

                        Dim previousNoteSpace As String = noteSpace
                        noteSpace &= " " & arrayNotes(j)
                        If Trim(noteSpace).Length > maxLength Then
                            If j > i Then
                                noteSpace = previousNoteSpace
                            Else
                                ' A single word longer than a line is cut at maxLength, and the
                                ' rest of it starts the next line.
                                noteSpace = arrayNotes(j).Substring(0, maxLength)
                                arrayNotes(j) = arrayNotes(j).Substring(maxLength)
                            End If
                            parsedNotes.Add(New NotesDTO() With {.AccountCode = accountCode.Trim(),
                                                                     .ArrayOffset = lineNumber,
                                                                     .NoteText = Trim(noteSpace),
                                                                     .StatementPos = "n"})
                            ' Setting i to j - 1 lets the loop's Next step i to j. The next line
                            ' then starts with the word that did not fit, or with the remainder of
                            ' a cut word.
                            i = j - 1
                            lineNumber += 1
                            Exit For
                        ElseIf j = lastWordPos Then
                            parsedNotes.Add(New NotesDTO() With {.AccountCode = accountCode.Trim(),
                                                                     .ArrayOffset = lineNumber,
                                                                     .NoteText = Trim(noteSpace),
                                                                     .StatementPos = "n"})
                            ' Pushing i past the last index ends the outer loop once the final
                            ' line is written.
                            i = j + 1
                            lineNumber += 1
                        End If
                    Next

                Next
            Else
                parsedNotes.Add(New NotesDTO() With {.AccountCode = accountCode.Trim(),
                                                         .ArrayOffset = 1,
                                                         .NoteText = notes.Trim(),
                                                         .StatementPos = "n"})
            End If
            Return parsedNotes
        End Function

        Public Shared Function Merged(notes As IList(Of NotesDTO)) As String

            Dim stringBuilder As StringBuilder = New StringBuilder()
            Dim first As Boolean = True

            Dim currentNote As String

            ' Order By restores line order whatever the list order. Each line after the first gets
            ' one separating space unless it starts with a space or the previous line ended with
            ' one. As a result, chunks cut from a single long word come back separated by spaces.
            For Each notesLine In From currentNotesDTO In notes Order By currentNotesDTO.ArrayOffset
                currentNote = notesLine.NoteText
                If Not first AndAlso Not (currentNote.StartsWith(" ")) Then
                    stringBuilder.Append(" ")
                End If
                stringBuilder.Append(currentNote)
                first = currentNote.EndsWith(" ")
            Next

            Return stringBuilder.ToString
        End Function
    End Class
End Namespace
