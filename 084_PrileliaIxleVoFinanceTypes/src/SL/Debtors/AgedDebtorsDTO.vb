' One aged-debtors row, the row type AgedDebtorsBaseDTO plugs into its base class. It extends
' BaseCreditorsDebtorsDTO with five customer attributes. Each added property is a plain get/set
' marked both as a DataMember and with a DTOField label. The fields start as Nothing, so an unset
' attribute stays null rather than empty.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core

Namespace SL.Debtors

    Public Class AgedDebtorsDTO
        Inherits Prilelia.IxleVo.Finance.Types.Data.BaseCreditorsDebtorsDTO

        ''' <summary>
        ''' None of these fields is validated or derived from another. CustomerOrderNo in particular
        ''' is a free string, so leading zeros or letters are kept exactly as assigned.
        ''' </summary>
        Private _CustomerRegion As String
        Private _CustomerTerritory As String
        Private _CustomerClass As String
        Private _CustomerCreditControl As String
        Private _CustomerOrderNo As String

        'Class constructor
        Public Sub New()
            MyBase.New()
        End Sub

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Customer Region")> _
        Public Property CustomerRegion() As String
            Get
                Return _CustomerRegion
            End Get
            Set(ByVal Value As String)
                _CustomerRegion = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Customer Territory")> _
        Public Property CustomerTerritory() As String
            Get
                Return _CustomerTerritory
            End Get
            Set(ByVal Value As String)
                _CustomerTerritory = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Customer Class")> _
        Public Property CustomerClass() As String
            Get
                Return _CustomerClass
            End Get
            Set(ByVal Value As String)
                _CustomerClass = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Customer Credit Control")> _
        Public Property CustomerCreditControl() As String
            Get
                Return _CustomerCreditControl
            End Get
            Set(ByVal Value As String)
                _CustomerCreditControl = Value
            End Set
        End Property

        ''' <summary>
        ''' The DataMember name defaults to the property name, while the DTOField text is a separate
        ''' label. Renaming the property changes the serialized name but not that label.
        ''' </summary>
        <System.Runtime.Serialization.DataMember()> _
     <DTOField("Customer Order No")> _
        Public Property CustomerOrderNo() As String
            Get
                Return _CustomerOrderNo
            End Get
            Set(ByVal Value As String)
                _CustomerOrderNo = Value
            End Set
        End Property

    End Class

End Namespace
