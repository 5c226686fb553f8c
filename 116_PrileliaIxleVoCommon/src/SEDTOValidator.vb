' Gives two abstract validator bases the same pair of configuration references, which are only
' stored and returned here for subclasses to read. One extends the plain validator for any object
' with a source and adds a helper that joins property-name arrays. The other extends the warning
' validator for business DTOs and lets a message's parameters be given one by one.
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework

''' <summary>
''' Neither configuration property is set in this class; each stays Nothing until a caller assigns
''' it.
''' </summary>
Public MustInherit Class SEDTOValidator(Of T As DTO.Base.Core.IBusinessObjectWithSource)
    Inherits API.Framework.Validation.DTOValidator(Of T)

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
#End Region

    ''' <summary>
    ''' The base properties followed by the given ones.
    ''' </summary>
    Protected Shared Function AppendedProperties(ByVal baseProperties As String(), ByVal ParamArray properties As String()) As String()
        ' Concat keeps order and duplicates: {"A","B"} with "B","C" gives {"A","B","B","C"}, and
        ' with no extra names the result is a new array equal to the base.
        Return baseProperties.Concat(properties).ToArray()
    End Function

End Class

''' <summary>
''' Adding extra members needed in the DTOWarningValidator...
''' </summary>
Public MustInherit Class SEDTOValidatorNew(Of T As DTO.Base.BusinessDTO)
    Inherits Prilelia.API.Common.Validation.DTOWarningValidator(Of T)

#Region "Properties"
    ''' <summary>
    ''' These are separate fields from SEDTOValidator's, so the two classes share no configuration
    ''' state.
    ''' </summary>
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
#End Region

    ''' <summary>
    ''' Adds the message with its parameters given one by one.
    ''' </summary>
    Protected Overloads Sub AddMessage(ByVal messageId As String, ByVal ParamArray additionalParameters As String())
        ' ParamArray packs the arguments, so AddMessage("Id", "a", "b") hands {"a","b"} to the
        ' base overload, and a call with no parameters hands it an empty array.
        MyBase.AddMessage(messageId, additionalParameters)
    End Sub

End Class
