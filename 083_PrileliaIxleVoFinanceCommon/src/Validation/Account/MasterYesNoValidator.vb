' Builds on BaseYesNoValidator and reports, through IMasterDTOValidator, the names held in
' _propertiesNotMerged as its validated properties.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public Class MasterYesNoValidator(Of T As {AccountBaseDTO}) : Inherits BaseYesNoValidator(Of T)
        Implements IMasterDTOValidator

        ''' <summary>
        ''' Starts empty and nothing in this class adds to it, so PropertiesValidated yields an
        ''' empty list.
        ''' </summary>
        Private _propertiesNotMerged As New List(Of String)

        Default Public Overrides ReadOnly Property GetCode(account As T) As String
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public Overrides ReadOnly Property MessageID As String
            Get
                Throw New NotImplementedException
            End Get
        End Property

        ''' <summary>
        ''' Declared Private but bound to the interface member, so callers reach it only through an
        ''' IMasterDTOValidator reference.
        ''' </summary>
        Private ReadOnly Property PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
            Get
                Return _propertiesNotMerged
            End Get
        End Property
    End Class
End Namespace
