' Validators for account DTOs. One checks that an analysis code, when given, exists in the lookup
' DAO and reports the failure against the analysis-code slot picked by a subclass's Postfix
' letter. The other rejects a blank account name. Both plug into MasterDTOValidatorBase by
' overriding InternalValidate and PropertiesValidated, adding a message key and returning False
' when the check fails.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public MustInherit Class AnalysisCodeBaseValidator(Of T As AccountBaseDTO)
        Inherits MasterDTOValidatorBase(Of T)


        ''' <summary>
        ''' Must be set before a non-blank Code is validated, because InternalValidate calls it
        ''' directly.
        ''' </summary>
        Public Property CECenacodeDAO As ICECenacodeDAO

        Public Overridable ReadOnly Property CenaCode As String


        Public Overridable ReadOnly Property Code As String

        Protected MustOverride ReadOnly Property Postfix As String

        ''' <summary>
        ''' Subclasses supply CenaCode, Code and Postfix; the object passed in is not read.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal objectToValidate As T) As Boolean
            Dim blSuccess As Boolean = True
            ' A null, empty or whitespace Code passes without any lookup.
            If Not String.IsNullOrWhiteSpace(Code) Then
                If CECenacodeDAO.GetData(CenaCode, Code) Is Nothing Then
                    AddMessage("AnalysisCodesValidatorException.InvalidAnalysisCode")
                    blSuccess = False
                End If
            End If
            Return blSuccess
        End Function

        Protected Overrides Sub SetMessageParameters(objectToValidate As T)
            MyBase.MessageParameters = New List(Of String) From {Postfix, Code}
        End Sub

        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Dim strNumber As String = "1"
                ' Letters A to F map to 1 to 6, so Postfix "C" yields "AnalysisCodes.Code3"; any
                ' other Postfix keeps the default 1.
                Select Case Postfix
                    Case "A"
                        strNumber = "1"
                    Case "B"
                        strNumber = "2"
                    Case "C"
                        strNumber = "3"
                    Case "D"
                        strNumber = "4"
                    Case "E"
                        strNumber = "5"
                    Case "F"
                        strNumber = "6"
                End Select
                Return New List(Of String) From {"AnalysisCodes.Code" & strNumber}
            End Get
        End Property

    End Class


    Public Class BlankAccountNameValidator(Of T As AccountBaseDTO)
        Inherits MasterDTOValidatorBase(Of T)

        ''' <summary>
        ''' One list per validator instance, returned as is on every read.
        ''' </summary>
        Private _PropertiesValidated As List(Of String) = New List(Of String) From {"Name"}

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If String.IsNullOrWhiteSpace(objectToValidate.Name) Then
                AddMessage("BlankAccountNameBaseValidator.NameMissing")
                Return False
            End If
            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return _PropertiesValidated
            End Get
        End Property
    End Class


End Namespace
