' Base for master-record data-access classes that turn Sage objects into DTOs. A subclass supplies
' how a code is looked up in Sage and how a Sage object becomes a DTO. Downloads drives both for a
' list of codes after an enquiry access check, and progress messages are thinned out.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Sage200.Finance.Server

    Public MustInherit Class MasterSDAO(Of TDTO As MasterDTO)
        Inherits SageSDAOBase


        Protected MustOverride Function CreateDTOFromSageObject(ByVal sageObject As Object,
                                                                ByVal downloadOptions As DownloadOptions) As MasterDTO
        Public MustOverride Function GetSageObjectForCode(ByVal code As String) As Object

        Protected Overrides Sub PublishMessage(ByVal numberRead As Integer, ByVal code As String)
            ' Publishes every count below 20 and then only multiples of 10: 1 to 19 and 20 are
            ' sent, 25 is skipped, 30 is sent.
            If numberRead < 20 OrElse numberRead Mod 10 = 0 Then
                'publish only some messages, to avoid excessive flooding
                MyBase.PublishMessage(numberRead, code)
            End If
        End Sub

        ''' <summary>
        ''' Throws before reading anything if enquiry access is refused. Codes that return no Sage
        ''' object are skipped without error, so the result can be shorter than codes; an empty list
        ''' of codes yields an empty result.
        ''' </summary>
        Public Function Downloads(ByVal codes As List(Of String), ByVal downloadOptions As DownloadOptions) As List(Of TDTO)
            If Not ModuleAccessCheck.CanEnquiry Then Throw New Exception("Access denied to view account details.")

            Dim results As New List(Of TDTO)
            Dim counter As Integer = 1

            For Each code As String In codes
                Dim sageObject = GetSageObjectForCode(code)
                counter += 1
                If sageObject IsNot Nothing Then
                    results.Add(CreateDTOFromSageObject(sageObject, downloadOptions))
                End If
            Next
            Return results
        End Function

    End Class

End Namespace
