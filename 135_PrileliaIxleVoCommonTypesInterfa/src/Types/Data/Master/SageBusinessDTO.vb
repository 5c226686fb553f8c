Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base

Namespace Global.Prilelia.IxleVo.Common.Types.Data.Master
    ''' <summary>
    ''' A DTO read from and written to ERP tables. RecordsFound names the tables that already hold
    ''' its rows; Original is the stored state that changes are compared with.
    ''' </summary>
    <DataContract(IsReference:=True)>
    Public MustInherit Class SageBusinessDTO
        Inherits BusinessDTO

        Private _recordsFound As List(Of String)

        Public Property Original As SageBusinessDTO

        Public ReadOnly Property RecordsFound As List(Of String)
            Get
                If _recordsFound Is Nothing Then _recordsFound = New List(Of String)
                Return _recordsFound
            End Get
        End Property
    End Class
End Namespace
