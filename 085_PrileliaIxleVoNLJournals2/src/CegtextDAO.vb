Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>
''' The extended text of journals (cegtextm), five lines of 60 characters a row. key_field1 holds
''' the journal number (the transaction number once posted), key_field2 the journal-wide line
''' number, blank for the journal's own text; the lookups return the rows by that key.
''' </summary>
Public Class CegtextDAO
    Inherits SageBaseDAO
    Implements ICegtextDAO

    ''' <summary>
    ''' Width of each of the five text columns. Split cuts text into pieces of this length and
    ''' SaveData sizes its text parameters to it, so one row holds at most 300 characters.
    ''' </summary>
    Private Const TextWidth As Integer = 60

    Public Sub New()
        MyBase.New(SageModules.Finance)
    End Sub

    Public Function GetData(journalnumber As String) As Dictionary(Of String, ExtendedTextDTO) Implements ICegtextDAO.GetData
        Dim builder = CreateDbParametersBuilder()
        ' The key fields are sized 46, 26 and 19 here, in SaveData and in DeleteForJournal.
        builder.Create().Name("key_field1").Type(DbType.String).Size(46).Value(journalnumber)
        Dim texts As New Dictionary(Of String, ExtendedTextDTO)
        For Each row As ExtendedTextDTO In AdoTemplate.QueryWithRowMapperDelegate(Of ExtendedTextDTO)(CommandType.Text,
                "select key_field1, key_field2, key_field3, journal_text1, journal_text2, journal_text3, journal_text4, journal_text5 from " & FullTableName("cegtextm") & " where key_field1 = @key_field1",
                Function(reader, rowNum) New ExtendedTextDTO With {
                    .KeyField1 = reader.GetString(0).TrimEnd(), .KeyField2 = reader.GetString(1).Trim(), .KeyField3 = reader.GetString(2).TrimEnd(),
                    .JournalText1 = reader.GetString(3).TrimEnd(), .JournalText2 = reader.GetString(4).TrimEnd(), .JournalText3 = reader.GetString(5).TrimEnd(),
                    .JournalText4 = reader.GetString(6).TrimEnd(), .JournalText5 = reader.GetString(7).TrimEnd()},
                builder.GetParameters())
            texts(row.KeyField2) = row
        Next
        ' A journal with no text rows gives an empty dictionary, not Nothing.
        Return texts
    End Function

    Public Function GetDataBasedOnSequenceNo(journalnumber As String) As Dictionary(Of String, ExtendedTextDTO) Implements ICegtextDAO.GetDataBasedOnSequenceNo
        ' This runs the same query as GetData, with the same keys and no extra ordering.
        Return GetData(journalnumber)
    End Function

    ''' <summary>
    ''' SaveData only inserts and never updates, so replacing text means calling DeleteForJournal
    ''' first. It returns True only when exactly one row was written.
    ''' </summary>
    Public Function SaveData(extText As ExtendedTextDTO) As Boolean Implements ICegtextDAO.SaveData
        Dim builder = CreateDbParametersBuilder()
        With extText
            builder.Create().Name("key_field1").Type(DbType.String).Size(46).Value(.KeyField1)
            ' A Nothing KeyField2, KeyField3 or text line is sent as "". KeyField1 is passed as it
            ' stands.
            builder.Create().Name("key_field2").Type(DbType.String).Size(26).Value(If(.KeyField2, String.Empty))
            builder.Create().Name("key_field3").Type(DbType.String).Size(19).Value(If(.KeyField3, String.Empty))
            ' The Select index is shifted by one so that the parameter names run from
            ' journal_text1 to journal_text5 and match the insert statement.
            For Each line In {.JournalText1, .JournalText2, .JournalText3, .JournalText4, .JournalText5}.Select(Function(t, i) New With {.Text = t, .Index = i + 1})
                builder.Create().Name("journal_text" & line.Index).Type(DbType.String).Size(TextWidth).Value(If(line.Text, String.Empty))
            Next
        End With
        Return AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("cegtextm") &
            " (key_field1, key_field2, key_field3, journal_text1, journal_text2, journal_text3, journal_text4, journal_text5) values (@key_field1, @key_field2, @key_field3, @journal_text1, @journal_text2, @journal_text3, @journal_text4, @journal_text5)",
            builder.GetParameters()) = 1
    End Function

    Public Function SplitExtendedHeaderText(transItem As IFinancialTransItem) As ExtendedTextDTO Implements ICegtextDAO.SplitExtendedHeaderText
        Dim journal = DirectCast(transItem, NLJournalDTO)
        ' Header text is keyed by the journal's ItemNo with an empty line key, which GetData
        ' returns under "". Any item that is not an NLJournalDTO throws InvalidCastException.
        Return Split(journal.ExtendedLongText, journal.ItemNo, String.Empty)
    End Function

    ''' <summary>The text of a line, keyed by the line's number within the journal.</summary>
    Public Function SplitExtendedDetailText(transDetail As IFinancialTransDetail, jrnNumber As String, iPageCnt As Integer, iLineCnt As Integer, slash As String) As ExtendedTextDTO Implements ICegtextDAO.SplitExtendedDetailText
        Return Split(DirectCast(transDetail, NLJournalDetailDTO).ExtendedLongText, jrnNumber, CStr((iPageCnt - 1) * 10 + iLineCnt))
    End Function

    Public Sub DeleteForJournal(journalNo As String) Implements ICegtextDAO.DeleteForJournal
        Dim builder = CreateDbParametersBuilder()
        builder.Create().Name("key_field1").Type(DbType.String).Size(46).Value(journalNo)
        ' All of a journal's rows, header and lines alike, share key_field1, so this one statement
        ' removes all of them.
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("cegtextm") & " where key_field1 = @key_field1", builder.GetParameters())
    End Sub

    Private Shared Function Split(text As String, key As String, line As String) As ExtendedTextDTO
        ' part(i) returns the i-th 60-character slice. For a 130-character text, part(2) is
        ' Substring(120, 10) and part(3) and part(4) are "". Nothing or text that is too short
        ' gives "", and anything past 300 characters is dropped.
        Dim part = Function(i As Integer) If(text Is Nothing OrElse text.Length <= i * TextWidth, String.Empty, text.Substring(i * TextWidth, Math.Min(TextWidth, text.Length - i * TextWidth)))
        Return New ExtendedTextDTO With {.KeyField1 = key, .KeyField2 = line, .KeyField3 = String.Empty,
            .JournalText1 = part(0), .JournalText2 = part(1), .JournalText3 = part(2), .JournalText4 = part(3), .JournalText5 = part(4)}
    End Function

End Class
