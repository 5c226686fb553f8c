' Holds the group name strings for journal header, details and recurring dates.
Namespace Prilelia.Excelerator.Sage200.NLJournals
    Public Module GroupNames
        Public JournalHeader As String = "Journal"
        Public JournalDetails As String = "JournalDetails"
        Public RecurringDatesGroup As String = "RecurringDate"
    End Module
End Namespace
