' A warning-level check that a non-blank PRPostType is "P" or "D", applied only while
' ProjectConfig.DA0567 is true.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace PostingCode
Public Class PRPostTypeValidator
    Inherits MasterDTOWarningValidatorBase(Of PostingCodeDTO)

    ''' <summary>
    ''' Overridden to implement this object specific validation
    ''' </summary>
    ''' <param name="objectToValidate">Object to validate</param>
    ''' <returns></returns>
    Protected Overrides Function InternalValidate(objectToValidate As Finance.Types.GL.PostingCodeDTO) As Boolean
        If Not String.IsNullOrWhiteSpace(objectToValidate.PRPostType) And
                       ProjectConfig.DA0567 Then
            ' Blank values pass, and the comparison is case-sensitive, so "p" is rejected.
            If objectToValidate.PRPostType <> "P" And objectToValidate.PRPostType <> "D" Then
                Me.AddMessage("PRPostTypeValidator.InvalidPRPostType")
                Return False
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Names the single property this validator reports on; the same list instance is returned on
    ''' every read.
    ''' </summary>
    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"PRPostType"}

    Protected Overrides Sub SetMessageParameters(masterTableDTO As PostingCodeDTO)
        ' The rejected PRPostType value is the only message parameter.
        Me.MessageParameters = New List(Of String) From {masterTableDTO.PRPostType}
    End Sub

    ''' <summary>
    ''' Overrided to return the name of the properties validated
    ''' </summary>
    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
End Namespace
