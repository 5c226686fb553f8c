' Contract for storing NotesDTO records. Single notes are inserted, updated or deleted as objects,
' while reads and bulk deletes go by account code.
Imports Prilelia.IxleVo.Finance.Types.DTO
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types

Namespace DAO
    Public Interface INotesBaseDAO
        ReadOnly Property TableName As String
        ReadOnly Property FieldName As String
        ''' <summary>
        ''' Delete is overloaded: passing a NotesDTO removes that note, and passing a String removes
        ''' by account code.
        ''' </summary>
        Overloads Sub Delete(ByVal note As NotesDTO)
        Overloads Sub Delete(ByVal accountCode As String)
        Sub InsertRow(ByVal note As NotesDTO)
        Sub UpdateRow(ByVal note As NotesDTO)
        Function GetData(accountCode As String) As IList(Of NotesDTO)

    End Interface
End Namespace
