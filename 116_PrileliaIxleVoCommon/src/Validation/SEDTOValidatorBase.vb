Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation
    ''' <summary>
    ''' Base for the IxleVo validators of business DTOs: a validator of API.Common with the
    ''' company's system keys and installed projects.
    ''' </summary>
    Public MustInherit Class SEDTOValidatorBase(Of T As BusinessDTO)
        Inherits Prilelia.API.Common.Validation.DTOValidatorBase(Of T)

        Public Property SageConfig As ISageConfiguration
        Public Property ProjectConfig As IProjectConfiguration
    End Class

    ''' <summary>
    ''' Base for the validators of master records. PropertiesValidated names the DTO properties
    ''' checked, so MasterDTOValidatorGroup can leave out a check of unchanged stored values.
    ''' </summary>
    Public MustInherit Class MasterDTOValidatorBase(Of T As BusinessDTO)
        Inherits SEDTOValidatorBase(Of T)
        Implements IMasterDTOValidator

        Protected Overridable ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IMasterDTOValidator_PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
            Get
                Return PropertiesValidated
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base for the master record validators that can raise a warning the user may ignore.
    ''' </summary>
    Public MustInherit Class MasterDTOWarningValidatorBase(Of T As BusinessDTO)
        Inherits SEDTOWarningValidatorBase(Of T)
        Implements IMasterDTOValidator

        Protected Overridable ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IMasterDTOValidator_PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
            Get
                Return PropertiesValidated
            End Get
        End Property
    End Class
End Namespace
