' Contract for reading, writing and deleting lists of ContactDTO records. Reads and deletes go by
' supplier code, while insert and update take an account code plus the whole contact list in one
' call.
Imports Prilelia.IxleVo.Finance.Types
Imports System.Collections.Generic

Namespace DAO
    Public Interface IContactsBaseDAO
        Sub Delete(supplier As String)
        Function GetData(supplier As String) As List(Of ContactDTO)
        Sub InsertRow(ByVal accountCode As String, ByVal contacts As List(Of ContactDTO))
        Sub UpdateRow(ByVal accountCode As String, ByVal contacts As List(Of ContactDTO))

        ReadOnly Property TableName As String

        ReadOnly Property FieldName As String

    End Interface

End Namespace
