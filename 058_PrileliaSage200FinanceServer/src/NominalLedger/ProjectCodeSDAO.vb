' Reads Sage project status views that are of the Project item type and maps each to a code,
' description, status and percentage complete DTO. One instance is created the first time
' GetInstance is read and is shared by every later caller.
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger
Imports Prilelia.Sage200.Server.Core
Imports Sage.Accounting.ProjectCosting
Imports Sage.Accounting.ProjectCosting.Views
Namespace Prilelia.Sage200.Finance.Server.NominalLedger
    Public Class ProjectCodeSDAO
        Inherits SageSDAOBase
        Implements IProjectCodeSDAO
        ''' <summary>
        ''' Shared, so it holds one instance across all callers of GetInstance.
        ''' </summary>
        Private Shared _instance As IProjectCodeSDAO

        Public Function GetProjectCodes() As System.Collections.Generic.List(Of Types.NominalLedger.ProjectCodeDTO) Implements IProjectCodeSDAO.GetProjectCodes
            Dim list As New PCProjectStatusViews
            ' Keeps only views whose item type is Project; other project item types are left out.
            list.Query.Filters.Add(New Sage.ObjectStore.Filter("PCProjectItemTypeID", PCProjectItemTypeEnum.Project))
            Dim result As New List(Of ProjectCodeDTO)
            For Each view As PCProjectStatusView In list
                Dim dto As New ProjectCodeDTO
                dto.Code = view.Code
                ' The view's Title is used as the DTO description.
                dto.Description = view.Title
                dto.Status = view.StatusDescription
                dto.PercentageComplete = view.PercentageComplete
                result.Add(dto)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Registered with InstancesManager as the source for the project code key.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As IProjectCodeSDAO
            Get
                If _instance Is Nothing Then
                    _instance = New ProjectCodeSDAO
                End If
                Return _instance
            End Get
        End Property
    End Class
End Namespace
