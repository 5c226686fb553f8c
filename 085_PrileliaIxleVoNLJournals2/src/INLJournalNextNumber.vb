''' <summary>
''' Hands out journal numbers; callers set JournalType before calling GetNextNumber.
''' </summary>
Public Interface INLJournalNextNumber

#Region " Properties "

	Property JournalType As String

#End Region

#Region " Methods "

	Function GetNextNumber() As String

#End Region

End Interface
