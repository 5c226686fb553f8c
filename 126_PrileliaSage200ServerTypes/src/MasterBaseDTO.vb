' Header record that exposes its children as master records and counts how many of them are saved.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Server.Types.Interfaces

<DataContract()>
Public Class MasterBaseDTO
    Inherits ExtendedMainBusinessDTO
    <DataMember()> Public Property SavedValidatedImmediately As Boolean = False
    Public ReadOnly Property Items As IEnumerable(Of MasterDTO)
        Get
            Return Children
        End Get
    End Property
    Public ReadOnly Property ItemsSaved As Long
        Get
            ' Counts the items whose IsSaved is true, as a Long; for example, three children with
            ' two saved give 2.
            Return Items.LongCount(Function(item) item.IsSaved)
        End Get
    End Property
End Class
