' Base for warning validators over business DTOs, holding the configuration references and a
' message mapper that subclasses set. Every warning DTO the base creates passes through the mapper
' before it is returned, so MessageMapper must be assigned before the first warning is raised.
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework

Namespace Validation
    Public MustInherit Class SEDTOWarningValidatorBase(Of T As BusinessDTO)
        Inherits Prilelia.API.Common.Validation.DTOWarningValidator(Of T)

#Region "Properties"
        Private _SageConfig As Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration
        Public Property SageConfig() As Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration
            Get
                Return _SageConfig
            End Get
            Set(value As Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)
                _SageConfig = value
            End Set
        End Property

        Private _ProjectConfig As Prilelia.IxleVo.Common.Types.Interfaces.IProjectConfiguration
        Public Property ProjectConfig() As Prilelia.IxleVo.Common.Types.Interfaces.IProjectConfiguration
            Get
                Return _ProjectConfig
            End Get
            Set(value As Prilelia.IxleVo.Common.Types.Interfaces.IProjectConfiguration)
                _ProjectConfig = value
            End Set
        End Property

        Private _MessageMapper As API.Framework.IMessageMapper
        Public Property MessageMapper As API.Framework.IMessageMapper
            Get
                Return _MessageMapper
            End Get
            Set(value As API.Framework.IMessageMapper)
                _MessageMapper = value
            End Set
        End Property

        ''' <summary>
        ''' This is set once as the instance is built; TypeName(Me) gives the runtime class, so a
        ''' subclass reports its own name, not this base's.
        ''' </summary>
        Private _WhoAmI As String = TypeName(Me)
        Public Overrides ReadOnly Property WhoAmI() As String
            Get
                Return _WhoAmI
            End Get
        End Property
#End Region

        Protected Overrides Function CreateWarningMessageDTO(objectToValidate As T, id As String, errorneousProperties() As String, warningOptions As List(Of WarningOption)) As WarningMessageDTO
            Dim warningMessageDTO As WarningMessageDTO = MyBase.CreateWarningMessageDTO(objectToValidate, id, errorneousProperties, warningOptions)
            ' The mapper works on the DTO the base built, which is then returned as the mapper
            ' left it.
            MessageMapper.MapErrorMessage(warningMessageDTO)

            Return warningMessageDTO
        End Function

        ''' <summary>
        ''' Adds the message with its parameters given one by one.
        ''' </summary>
        Protected Overloads Sub AddMessage(ByVal messageId As String, ByVal ParamArray additionalParameters As String())
            ' ParamArray packs the arguments, so AddMessage("Id", "x") hands {"x"} to the base
            ' overload, and a call with no parameters hands it an empty array.
            MyBase.AddMessage(messageId, additionalParameters)
        End Sub

    End Class
End Namespace
