' Narrows the master server API to one DTO type and routes Downloads to the data-access object
' that a subclass supplies through MasterDAO. Subclasses must also implement Delete for a list of
' codes.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Finance.Server.Core
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Sage200.Finance.Server
    <DataContract()>
    Public MustInherit Class MasterServerAPI(Of TDTO As MasterDTO)
        Inherits MasterServerAPI

        Public MustOverride Function Delete(codes As List(Of String)) As ResultList

        ''' <summary>
        ''' Protected so only derived classes can construct it.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Delegates to MasterDAO, so the access check and the skipping of unknown codes are those
        ''' of MasterSDAO.Downloads.
        ''' </summary>
        Public Overridable Function Downloads(codes As System.Collections.Generic.List(Of System.String), downloadOptions As DownloadOptions) As System.Collections.Generic.IEnumerable(Of TDTO)
            Return Me.MasterDAO.Downloads(codes, downloadOptions)
        End Function
        <IgnoreDataMember()> Protected MustOverride ReadOnly Property MasterDAO() As MasterSDAO(Of TDTO)


    End Class
End Namespace
