' Checks the AnalysisXRef of a stock record against the STnlrefDAO lookup, allowing it to be
' blank; a non-blank value with no matching rows adds an invalid-reference message and fails.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Common.Data.ST
Imports Prilelia.IxleVo.Distribution.Types.ST

''' <summary>
'''  Represents a Stock GL Category DTO Validator.
''' </summary>
Public Class StockGLCategoryValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

#Region "Properties"

#Region "Injected Properties"

    Public Property STnlrefDAO() As ISTnlrefDAO
        Get
            Return _STnlrefDAO
        End Get
        Set(ByVal value As ISTnlrefDAO)
            _STnlrefDAO = value
        End Set
    End Property

#End Region

#Region "Variables"

    Private _STnlrefDAO As ISTnlrefDAO
    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"AnalysisXRef"}

#End Region

#End Region


    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean

        Try
            Dim result As Boolean = True

            MessageParameters = New List(Of String) From {objectToValidate.AnalysisXRef}

            ' Allow blank
            If String.IsNullOrWhiteSpace(objectToValidate.AnalysisXRef) = False AndAlso STnlrefDAO.GetData(objectToValidate.AnalysisXRef).Count = 0 Then
                ' Error
                AddMessage("StockGLCategoryValidatorException.InvalidAnalysisXRef")
                result = False
            End If
            Return result
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try

    End Function

    Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
