Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Common.Helper
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Types
Imports Prilelia.IxleVo.Common.Types.TelemetryConstants
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.General
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Types.Period
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Security.Types


Namespace Validation.PR


''' <summary>
''' Loads the project for the line's code and stores it on PrProjectDTO, which the integration and
''' partial validators read afterwards.
''' </summary>
Public Class ProjectCodeValidator
    Inherits DTOValidator(Of IPRCodeDetails)

    Private _projectcodedao As IPRProjectDAO

    Public Property PRProjectDAO() As IPRProjectDAO
        Get
            Return _projectcodedao
        End Get
        Set(ByVal value As IPRProjectDAO)
            _projectcodedao = value
        End Set
    End Property


    ''' <summary>
    ''' Gets and validates project object
    ''' </summary>
    Protected Overrides Function Validate(ByVal prDetail As IPRCodeDetails) As Boolean

        'Get and set the PRProjectDTO object
        prDetail.PrProjectDTO = PRProjectDAO.GetData(prDetail.ProjectCode)

        'If the project object has not been set, validation has failed
        If prDetail.PrProjectDTO Is Nothing Then
            ' A Nothing result means no project has this code. The arguments here are property
            ' names, not values.
            AddMessage("projectCodeNotFound", "ProjectCode")
            Return False
            'If we get the data, make sure the postStatus is changeable
        ElseIf prDetail.PrProjectDTO.PostStatus <> "O" And prDetail.PrProjectDTO.PostStatus <> "P" Then
            ' Only "O" and "P" are accepted. VB string comparison treats Nothing as empty, so a
            ' missing status also fails here.
            AddMessage("projectInvalidStatus", "ProjectCode", "PrProjectDTO.PostStatus")
            Return False
            'Else validation has passed
        Else
            Return True
        End If

    End Function

End Class

Public Class ProjectCodeValidatorNew
    Inherits SEDTOValidatorNew(Of FinancialTransDetailDTO)

    Private _PRProjectDAO As IPRProjectDAO
    Public Property PRProjectDAO() As IPRProjectDAO
        Get
            Return _PRProjectDAO
        End Get
        Set(ByVal value As IPRProjectDAO)
            _PRProjectDAO = value
        End Set
    End Property


    ''' <summary>
    ''' Gets and validates project object
    ''' </summary>
    Protected Overrides Function InternalValidate(prDetail As FinancialTransDetailDTO) As Boolean

        ' A blank code passes without a lookup, and PrProjectDTO is left as it was.
        If String.IsNullOrWhiteSpace(prDetail.ProjectCode) Then Return True

        'Get and set the PRProjectDTO object
        prDetail.PrProjectDTO = PRProjectDAO.GetData(prDetail.ProjectCode)

        'If the project object has not been set, validation has failed
        If prDetail.PrProjectDTO Is Nothing Then
            ' The arguments are the code and status values, unlike the property names passed by
            ' ProjectCodeValidator.
            AddMessage("projectCodeNotFound", prDetail.ProjectCode)
            Return False
            'If we get the data, make sure the postStatus is changeable
        ElseIf prDetail.PrProjectDTO.PostStatus <> "O" And prDetail.PrProjectDTO.PostStatus <> "P" Then
            AddMessage("projectInvalidStatus", prDetail.ProjectCode, prDetail.PrProjectDTO.PostStatus)
            Return False
            'Else validation has passed
        Else
            Return True
        End If

    End Function

End Class
''' <summary>
''' For Partial and Invalid project project
''' Check wether the expense type and exp/rev code is valid in PPV
''' </summary>
Public Class ProjectPartialValidatorNew
    Inherits SEDTOValidatorNew(Of BusinessDTO)

    Private _PRPartialValidDAO As IPRPartialValidDAO
    Public Property PRPartialValidDAO() As IPRPartialValidDAO
        Get
            Return _PRPartialValidDAO
        End Get
        Set(ByVal value As IPRPartialValidDAO)
            _PRPartialValidDAO = value
        End Set
    End Property

    Private _CodeStructureProvider As ICodeStructureProvider
    Public Property CodeStructureProvider() As ICodeStructureProvider
        Get
            Return _CodeStructureProvider
        End Get
        Set(ByVal value As ICodeStructureProvider)
            _CodeStructureProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Helper method for validating check - validates Partial and Invalid status projects
    ''' </summary>
    ''' <param name="prDetail">Project detail object</param>
    ''' <returns>True is validation passes, false if fails</returns>
    ''' <remarks></remarks>
    Protected Overrides Function InternalValidate(prDetail As BusinessDTO) As Boolean

        ' The DTO must implement IPRCodeDetails, because the conversion throws otherwise.
        Dim prCodeDetail As IPRCodeDetails = prDetail
        ' A blank code passes, since no partial check applies.
        If String.IsNullOrWhiteSpace(prCodeDetail.ProjectCode) Then Return True

        'If we have a DTO
        With prCodeDetail
            'If we have a PrProjectDTO set up
            If .PrProjectDTO Is Nothing Then Return True
            'And the post status is partial
            If .PrProjectDTO.PostStatus = "P" Then
                'Try to find a matching record that has the expense type
                Dim expRevInd As String = If(.PRExpRevDTO.ExpRevInd = "E", "1", "3")

                ' The first lookup checks the expense type. The indicator is "1" when ExpRevInd is
                ' "E" and "3" for any other value, including Nothing. Example: "E" looks up ("1",
                ' project, ExpenseType), then ("2", project, ExpRevCode).
                If Not PRPartialValidDAO.Exist(expRevInd, .ProjectCode, .ExpenseType) Then
                    AddMessage("ExpenseTypeNotAllowedForProject", .ExpenseType, .ProjectCode)
                    Return False
                End If
                'Now try to find a record using both the exp/rev code and project code
                expRevInd = If(.PRExpRevDTO.ExpRevInd = "E", "2", "4")

                ' Reached only after the expense type passed, so both records must exist.
                If Not PRPartialValidDAO.Exist(expRevInd, .ProjectCode, .ExpRevCode) Then
                    AddMessage("ExpenseCodeNotAllowedForProject", .ExpRevCode, .ProjectCode)
                    Return False
                End If

            End If
        End With
        ' Any status other than "P", including "O", passes without lookups.
        Return True
    End Function

End Class


''' <summary>
''' For Partial and Invalid project project
''' Check wether the expense type and exp/rev code is valid in PPV
''' </summary>
Public Class ProjectPartialValidator
    Inherits DTOValidator(Of IPRCodeDetails)

    Private _PRPartialValidDAO As IPRPartialValidDAO
    Public Property PRPartialValidDAO() As IPRPartialValidDAO
        Get
            Return _PRPartialValidDAO
        End Get
        Set(ByVal value As IPRPartialValidDAO)
            _PRPartialValidDAO = value
        End Set
    End Property

    Private _CodeStructureProvider As ICodeStructureProvider
    Public Property CodeStructureProvider() As ICodeStructureProvider
        Get
            Return _CodeStructureProvider
        End Get
        Set(ByVal value As ICodeStructureProvider)
            _CodeStructureProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Helper method for validating check - validates Partial and Invalid status projects
    ''' </summary>
    ''' <param name="prDetail">Project detail object</param>
    ''' <returns>True is validation passes, false if fails</returns>
    ''' <remarks></remarks>
    Protected Overrides Function Validate(ByVal prDetail As IPRCodeDetails) As Boolean

        'If we have a DTO
        With prDetail
            'And the post status is partial
            If .PrProjectDTO.PostStatus = "P" Then
                'Try to find a matching record that has the expense type
                Dim expRevInd As String = If(.PRExpRevDTO.ExpRevInd = "E", "1", "3")

                ' There is no blank-code or missing-project guard here, so PrProjectDTO must
                ' already be set. The message arguments are property names, not values.
                If Not PRPartialValidDAO.Exist(expRevInd, .ProjectCode, .ExpenseType) Then
                    AddMessage("ExpenseTypeNotAllowedForProject", "ExpenseType", "ProjectCode")
                    Return False
                End If
                'Now try to find a record using both the exp/rev code and project code
                expRevInd = If(.PRExpRevDTO.ExpRevInd = "E", "2", "4")

                If Not PRPartialValidDAO.Exist(expRevInd, .ProjectCode, .ExpRevCode) Then
                    AddMessage("ExpenseCodeNotAllowedForProject", "ExpRevCode", "ProjectCode")
                    Return False
                End If

            End If
        End With
        ' Any status other than "P", including "O", passes without lookups.
        Return True
    End Function

End Class


End Namespace
