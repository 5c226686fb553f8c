' Adapts the shared account-code DB helper to one of two tables, chosen by the flag given to the
' constructor. The flag picks the master table and the key column, and decides whether two extra
' column bindings join the base mappings.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.GL

Public Class AccountCodeDBHelper
    Inherits AccountCodeCommonDBHelper(Of AccountCodeDTO)

    Public Property ForceUseNLMast As Boolean

    Public Sub New(forceUseNLMast As Boolean)
        MyBase.New()

        Me.forceUseNLMast = forceUseNLMast
    End Sub

    Protected Overrides ReadOnly Property MasterTableName() As String
        Get
            Return FullTableName(If(forceUseNLMast, "nlmastm", "nlaccm"))
        End Get
    End Property

    Protected Overrides Function CreateBaseTableMappings() As DTOToDBBindings
        Dim result = MyBase.CreateBaseTableMappings()
        With result
            ' Only the non-master table gets these bindings. Inside this branch the flag is false,
            ' so each mode resolves to DTOBindingMode.All.
            If Not forceUseNLMast Then
                'Banded in Trans Header
                .Add(New DTOBinding("AllowCreate", "build", If(forceUseNLMast, DTOBindingMode.OneWayToSource, DTOBindingMode.All)) With {.ConversionBinder = New ConvertYNToBoolean()})
                .Add(New DTOBinding("ShortDescription", "short_description", If(forceUseNLMast, DTOBindingMode.OneWayToSource, DTOBindingMode.All)))
            End If
        End With
        Return result
    End Function

    Protected Overrides ReadOnly Property CodeColumnName() As String
        Get
            If Not forceUseNLMast Then
                Return "account_code"
            End If

            Return "nominal_code"
        End Get
    End Property
End Class
