Imports Prilelia.IxleVo.Common
Imports Prilelia.API.Types.ComparisonTypes
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.API.Types.MetaData

Namespace Validation.Account

    Public Class MasterPropertyLengthValidator(Of T As {MasterRecordDTO}) : Inherits DTOPropertyValidatorBase(Of T) : Implements IMasterDTOValidator
        ' NOTE: We currently don't reallise data lengths into the region and so we need to disable this check
        Protected Overrides Function ValidateReadOnly(busObj As T, obj As Object, mdf As MetaDataField, sourceID As Object) As Boolean
            ' Every read-only field passes, whatever its value.
            Return True
        End Function

        ''' <summary>
        ''' A new empty list is returned on each call, so this validator reports no properties as
        ''' validated.
        ''' </summary>
        Public ReadOnly Property PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
            Get
                Return New List(Of String)

            End Get
        End Property
    End Class
End Namespace
