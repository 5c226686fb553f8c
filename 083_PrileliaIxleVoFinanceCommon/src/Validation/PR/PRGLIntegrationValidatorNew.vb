Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.General
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Validation.PR
Imports Prilelia.DTO.Base

''' <summary>
''' This validator verifies that the Source and Destinaton GL is valid when writing a PR GL posted line
''' </summary>
Namespace Validation.PR

''' <summary>
''' Walks the project's integration codes from level 1 to 5 and validates the first one that
''' generates a ledger code. Only that level's result decides the outcome.
''' </summary>
Public Class PRGLIntegrationValidatorNew
    Inherits SEDTOWarningValidatorBase(Of BusinessDTO)

    Public Property PRGLIntegration As PRGLIntegration

    Public Property ValidGLCode As IValidGLCode
    Public Property SageConfig As ISageConfiguration

    ''' <summary>
    ''' Trying to find out the numer of valid integration code starting from the next level of warning on project with the prCodeDetail, 
    ''' if it is valid then set the generated nominal code back to prCodeDetail 
    ''' </summary>
    ''' <param name="prDetail">
    ''' The code detail holding the project code and the next warning level
    ''' </param>
    Protected Overrides Function InternalValidate(ByVal prDetail As BusinessDTO) As Boolean

        ' Becomes True only when a generated code passes ledger validation and no result comes
        ' back.
        Dim intgValid As Boolean = False

        'Check the valid base on interface, for specific dataobject type prrclineitem etc. See class
        Dim prCodeDetail As IPRCodeDetails = prDetail
        'There is no errors or warning either if there is no project code.
        If String.IsNullOrWhiteSpace(prCodeDetail.ProjectCode) Then
            ' Lines with no project code pass with no message, and PrProjectDTO is never read.
            Return True
        End If

        Dim warnOnCode As Integer
        If Not String.IsNullOrWhiteSpace(prCodeDetail.PrProjectDTO.WarnOnCode) Then
            ' CInt throws for text that isn't numeric, so WarnOnCode must hold a number. A value
            ' outside 1 to 5 never triggers the level warning.
            warnOnCode = CInt(prCodeDetail.PrProjectDTO.WarnOnCode)
        Else
            ' Zero matches no level, so no level warning is given.
            warnOnCode = 0
        End If

        ' Overwritten at level 1 before it is read.
        Dim nextCode As String = prCodeDetail.PrProjectDTO.IntegrationCode1

        For level As Integer = 1 To 5
            ' The warning fires only when the loop reaches this level, which means every lower
            ' level was blank or failed to generate a code. Example: with WarnOnCode "3" and codes
            ' 1 and 2 blank, the warning comes before code 3 is tried. A code generated at level 1
            ' ends the loop before any warning.
            If level = warnOnCode Then
                'Just give a warning in this case if there is no prlevelwarning before.
                If Not IgnoreWarning(prDetail, "PRGLIntegrationValidator_LevelWarning", _
                               prCodeDetail.PrProjectDTO.ProjectCode, prCodeDetail.ExpRevCode, warnOnCode.Literal()) Then
                    ' An unacknowledged level warning stops validation before the code at this
                    ' level is tried.
                    Return False
                End If
            End If

            Select Case level
                Case 1
                    nextCode = prCodeDetail.PrProjectDTO.IntegrationCode1
                Case 2
                    nextCode = prCodeDetail.PrProjectDTO.IntegrationCode2
                Case 3
                    nextCode = prCodeDetail.PrProjectDTO.IntegrationCode3
                Case 4
                    nextCode = prCodeDetail.PrProjectDTO.IntegrationCode4
                Case 5
                    nextCode = prCodeDetail.PrProjectDTO.IntegrationCode5
            End Select


            'Even the next level is valid, try to find the nearest level which is  valid
            If Not String.IsNullOrWhiteSpace(nextCode) AndAlso PRGLIntegration.GenerateGLCode(nextCode, prDetail) Then
                'Check wheter we have already written the GL line before.

                Dim codeDetail As GLDetailsDTO = New GLDetailsDTO With {.NominalCode = prCodeDetail.GeneratedGLCode}

                Dim DBValidGLCodeResult As ValidGLCodeResultDTO = ValidGLCode.Validate(codeDetail, New ValidGLCodeOptions() With {.AllowSuspended = False, .ProjectAllowDirect = ProjectAllowDirectEnum.ViaProjectOnly})

                'If the GL Code is valid, still need to check if the GL code is in different dimension from the project code, if it is different,
                'there is no need to do further validation on it
                If DBValidGLCodeResult Is Nothing Then
                    ' A Nothing result means the generated code passed.
                    intgValid = True
                    Exit For
                End If
                'Check wheter the GL Line should be skipped or a warning/error should be given.
                Dim postingMissingPolicy As String = SageConfig.GetString("PRPOSTMISS")
                ' Read only after a generated code fails. Any value other than "ERROR" or
                ' "WARNSKIP" adds no message here.
                Select Case postingMissingPolicy
                    Case "ERROR"
                        ' Fails at once, so later levels are not tried.
                        AddNLValidateMessage(DBValidGLCodeResult, codeDetail.NominalCode)
                        Return False
                    Case "WARNSKIP"
                        'Skip means if the code is not deosn't exist and no warning before, add that warning.
                        If Not IgnoreWarning(prDetail, "PRGLIntegrationValidator_GLCodeSkipped", "NominalCode") Then
                            ' Reached only while the skip warning is not yet acknowledged.
                            AddNLValidateMessage(DBValidGLCodeResult, codeDetail.NominalCode)
                            Return False
                        End If
                End Select
                ' The first level that generates a code ends the loop whether or not its code
                ' passed, so a failed code is never replaced by a later level.
                Exit For
            End If
        Next
        ' False when no level generated a code, or when the generated code failed and no branch
        ' above returned. Both cases end with prIntegrationFailed.
        If Not intgValid Then
            AddMessage("prIntegrationFailed")
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overridable Sub AddNLValidateMessage(ByVal validResult As ValidGLCodeResultDTO, ByVal glcode As String)
        Dim messageText As String = String.Empty
        If Not String.IsNullOrWhiteSpace(validResult.MessageId) Then
        End If

        If validResult.AdditionFieldNames Is Nothing Then
            AddMessage("PRGLIntegrationValidator_GLCodeInvalid", glcode, messageText)
        Else
            ' The code and text go first so they fill the same argument positions as in the
            ' two-argument call.
            Dim vararray As New List(Of String)
            vararray.Add(glcode)
            vararray.Add(messageText)
            vararray.AddRange(validResult.AdditionFieldNames)
            AddMessage("PRGLIntegrationValidator_GLCodeInvalid", vararray.ToArray())
        End If

    End Sub

End Class

''' <summary>
''' Same level walk as the New class, for details already typed as IPRCodeDetails, with no check for
''' a blank project code.
''' </summary>
Public Class PRGLIntegrationValidator
    Inherits DTOValidator(Of IPRCodeDetails)

    Public Property PRGLIntegration As PRGLIntegration

    Public Property ValidGLCode As IValidGLCode
    Public Property SageConfig As ISageConfiguration

    ''' <summary>
    ''' Trying to find out the numer of valid integration code starting from the next level of warning on project with the prCodeDetail, 
    ''' if it is valid then set the generated nominal code back to prCodeDetail 
    ''' </summary>
    ''' <param name="prDetail">
    ''' The code detail holding the project code and the next warning level
    ''' </param>
    Protected Overrides Function Validate(ByVal prDetail As IPRCodeDetails) As Boolean
        ' Starts False and is set only when a generated code passes.
        Dim intgValid As Boolean

        Dim warnOnCode As Integer
        ' PrProjectDTO must be set before this runs. ProjectCodeValidator.Validate assigns it from
        ' the project code.
        If Not String.IsNullOrWhiteSpace(prDetail.PrProjectDTO.WarnOnCode) Then
            warnOnCode = CInt(prDetail.PrProjectDTO.WarnOnCode)
        Else
            warnOnCode = 0
        End If

        Dim nextCode As String = prDetail.PrProjectDTO.IntegrationCode1

        For level As Integer = 1 To 5
            ' As in the New class, the warning is raised only when the lower levels produced no
            ' code.
            If level = warnOnCode AndAlso Not IgnoreWarning(prDetail, "PRGLIntegrationValidator_LevelWarning", warnOnCode.Literal()) Then
                Return False
            End If

            Select Case level
                Case 1
                    nextCode = prDetail.PrProjectDTO.IntegrationCode1
                Case 2
                    nextCode = prDetail.PrProjectDTO.IntegrationCode2
                Case 3
                    nextCode = prDetail.PrProjectDTO.IntegrationCode3
                Case 4
                    nextCode = prDetail.PrProjectDTO.IntegrationCode4
                Case 5
                    nextCode = prDetail.PrProjectDTO.IntegrationCode5
            End Select


            'Even the next level is valid, try to find the nearest level which is  valid
            If Not String.IsNullOrWhiteSpace(nextCode) AndAlso PRGLIntegration.GenerateGLCode(nextCode, prDetail) Then
                'Check wheter we have already written the GL line before.

                Dim codeDetail As GLDetailsDTO = New GLDetailsDTO With {.NominalCode = prDetail.GeneratedGLCode}

                Dim DBValidGLCodeResult As ValidGLCodeResultDTO = ValidGLCode.Validate(codeDetail, New ValidGLCodeOptions() With {.AllowSuspended = False, .ProjectAllowDirect = ProjectAllowDirectEnum.ViaProjectOnly})

                'If the GL Code is valid, still need to check if the GL code is in different dimension from the project code, if it is different,
                'there is no need to do further validation on it
                If DBValidGLCodeResult Is Nothing Then
                    intgValid = True
                    Exit For
                End If
                'Check wheter the GL Line should be skipped or a warning/error should be given.
                Dim postingMissingPolicy As String = SageConfig.GetString("PRPOSTMISS")
                ' Unlike the New class, a failed code under an acknowledged "WARNSKIP", or under
                ' any other policy value, does not end the loop, so the next level is tried.
                Select Case postingMissingPolicy
                    Case "ERROR"
                        AddNLValidateMessage(DBValidGLCodeResult, codeDetail.NominalCode)
                        Return False
                    Case "WARNSKIP"
                        'Skip means if the code is not deosn't exist and no warning before, add that warning.
                        If Not IgnoreWarning(prDetail, "PRGLIntegrationValidator_GLCodeSkipped", "NominalCode") Then
                            AddNLValidateMessage(DBValidGLCodeResult, codeDetail.NominalCode)
                            Return False
                        End If
                End Select
            End If
        Next
        If Not intgValid Then
            AddMessage("prIntegrationFailed")
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overridable Sub AddNLValidateMessage(ByVal validResult As ValidGLCodeResultDTO, ByVal glcode As String)
        Dim messageText As String = String.Empty
        'Create and add the message text
        'Adjust for the code detail
        'Just for GL transactions.
        If Not String.IsNullOrWhiteSpace(validResult.MessageId) Then
            ' Turns the returned message id into readable text, with the ledger code as its
            ' argument. With no id the text stays empty.
            messageText = MessageMapper.CreateErrorDTO(New DTOErrorMessage(validResult.MessageId, "", glcode)).Description
        End If

        If validResult.AdditionFieldNames Is Nothing Then
            AddMessage("PRGLIntegrationValidator_GLCodeInvalid", glcode.Literal(), messageText.Literal())
        Else
            Dim vararray As New List(Of String)
            vararray.Add(glcode)
            vararray.Add(messageText)
            vararray.AddRange(validResult.AdditionFieldNames)
            AddMessage("PRGLIntegrationValidator_GLCodeInvalid", vararray.ToArray())
        End If

    End Sub

    ''' <summary>
    ''' We know what fields the properties are on
    ''' </summary>
    Protected Overrides ReadOnly Property BaseProperties() As String()
        Get
            Return {"ProjectCode", "ExpRevCode"}
        End Get
    End Property

    ''' <summary>
    ''' We have warnings
    ''' </summary>
    Protected Overrides ReadOnly Property HasWarnings() As Boolean
        Get
            Return True
        End Get
    End Property

End Class

End Namespace
