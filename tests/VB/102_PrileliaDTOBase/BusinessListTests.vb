Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Xunit

Namespace DTOBase

    ''' <summary>
    ''' The line list is created during construction with the journal itself as parent, so every
    ''' line added later can reach this header.
    ''' </summary>
    Public Class JournalDTO
        Inherits MainBusinessDTO
        Public ReadOnly Property Lines As New JournalLineList(Me)
    End Class

    Public Class JournalLineDTO
        Inherits BusinessDTO
    End Class

    Public Class JournalLineList
        Inherits BusinessListBase(Of JournalLineDTO)
        ''' <summary>
        ''' SetParent links the list to its owning document. Without it, GetMainDTOs on an added
        ''' line would have no header to return.
        ''' </summary>
        Public Sub New(owner As IEditableBusinessObject)
            SetParent(owner)
        End Sub
    End Class

    Public Class BusinessListTests

        <Fact>
        Public Sub LinesAddedToAListFindTheirHeader()
            Dim journal As New JournalDTO()
            Dim first As New JournalLineDTO(), second As New JournalLineDTO(), third As New JournalLineDTO()
            journal.Lines.Add(first)
            journal.Lines.AddRange({second, third})
            ' Lines added one at a time (first) and in bulk (third) both resolve to the same
            ' journal. A line never added to a list has no main DTO, so the result is empty.
            Assert.Same(journal, first.GetMainDTOs().Single())
            Assert.Same(journal, third.GetMainDTOs().Single())
            Assert.Empty(New JournalLineDTO().GetMainDTOs())
        End Sub

        ' A document whose type keeps the base Children (Nothing) has no saved children to count.
        <Fact>
        Public Sub TotalsOfADocumentWithoutChildrenAreZero()
            Dim journal As New JournalDTO()
            ' Totals returns a pair of counts, and both are 0 for a journal with no children.
            Assert.Equal((0, 0), journal.Totals())
            journal.CalculateTotals()
            ' Each counter CalculateTotals fills is 0, so their sum is 0 as well.
            Assert.Equal(0, journal.ItemsAdded + journal.ItemsUpdated + journal.ValidItems)
        End Sub

    End Class
End Namespace
