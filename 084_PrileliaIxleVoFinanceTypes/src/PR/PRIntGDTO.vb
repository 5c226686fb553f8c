' Holds one integration record as strings. It has an integration code with a description,
' project-side fields (code, status, type, analysis, cost centre), expense-side fields (group,
' type, code, analysis), nine mask slots and six spare slots. Each property is a plain get/set
' over its own private field, so there is no validation, trimming or cross-field rule, and setting
' one property never changes another. Every field starts as an empty string, so a new instance
' reads "" everywhere until a caller assigns something.
Namespace PR

    Public Class PRIntGDTo

        ''' <summary>
        ''' Starting at "" rather than Nothing lets callers compare or concatenate these values
        ''' without a null check. That holds only until a setter is given Nothing, which is stored
        ''' as it is.
        ''' </summary>
        Private _IntegrationCode As String = ""
        Private _Description As String = ""
        ''' <summary>
        ''' The project fields use shortened names such as ProjCode and ProjStatus, while
        ''' PRGLCodeDTO names its properties ProjectCode and ProjectStatus. A copier that matches
        ''' properties by name would pair none of them, so copying between the two types has to map
        ''' each one by hand.
        ''' </summary>
        Private _ProjCode As String = ""
        Private _ProjStatus As String = ""
        Private _ProjType As String = ""
        Private _ProjAnalysis As String = ""
        Private _ProjCostCentre As String = ""
        ''' <summary>
        ''' ExpGroup, ExpType, ExpCode and ExpAnalysis are likewise spelled differently from
        ''' ExpenseGroup, ExpenseType, ExpenseCode and ExpenseAnalysis in PRGLCodeDTO, so the same
        ''' hand mapping applies.
        ''' </summary>
        Private _ExpGroup As String = ""
        Private _ExpType As String = ""
        Private _ExpCode As String = ""
        Private _ExpAnalysis As String = ""
        ''' <summary>
        ''' Mask1 to Mask9 are nine independent slots with no shared logic or order enforced here.
        ''' Any meaning tied to their position comes from the code that fills and reads them.
        ''' </summary>
        Private _Mask1 As String = ""
        Private _Mask2 As String = ""
        Private _Mask3 As String = ""
        Private _Mask4 As String = ""
        Private _Mask5 As String = ""
        Private _Mask6 As String = ""
        Private _Mask7 As String = ""
        Private _Mask8 As String = ""
        Private _Mask9 As String = ""
        ''' <summary>
        ''' Spare1 to Spare6 are stored and returned unchanged like every other field; nothing in
        ''' this class reads them.
        ''' </summary>
        Private _Spare1 As String = ""
        Private _Spare2 As String = ""
        Private _Spare3 As String = ""
        Private _Spare4 As String = ""
        Private _Spare5 As String = ""
        Private _Spare6 As String = ""

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        Public Property ExpAnalysis() As String
            Get
                Return _ExpAnalysis
            End Get
            Set(ByVal value As String)
                _ExpAnalysis = value
            End Set
        End Property

        Public Property ExpCode() As String
            Get
                Return _ExpCode
            End Get
            Set(ByVal value As String)
                _ExpCode = value
            End Set
        End Property

        Public Property ExpGroup() As String
            Get
                Return _ExpGroup
            End Get
            Set(ByVal value As String)
                _ExpGroup = value
            End Set
        End Property

        Public Property ExpType() As String
            Get
                Return _ExpType
            End Get
            Set(ByVal value As String)
                _ExpType = value
            End Set
        End Property

        ''' <summary>
        ''' IntegrationCode is the one property name shared exactly by this type, PRGLCodeDTO and
        ''' PRIntDDTo, so it is the value a caller can match across the three without renaming.
        ''' </summary>
        Public Property IntegrationCode() As String
            Get
                Return _IntegrationCode
            End Get
            Set(ByVal value As String)
                _IntegrationCode = value
            End Set
        End Property

        ''' <summary>
        ''' Each MaskN property below reads and writes only its matching _MaskN field. Keep the
        ''' digits aligned when editing, or two slots would silently swap values.
        ''' </summary>
        Public Property Mask1() As String
            Get
                Return _Mask1
            End Get
            Set(ByVal value As String)
                _Mask1 = value
            End Set
        End Property

        Public Property Mask2() As String
            Get
                Return _Mask2
            End Get
            Set(ByVal value As String)
                _Mask2 = value
            End Set
        End Property

        Public Property Mask3() As String
            Get
                Return _Mask3
            End Get
            Set(ByVal value As String)
                _Mask3 = value
            End Set
        End Property

        Public Property Mask4() As String
            Get
                Return _Mask4
            End Get
            Set(ByVal value As String)
                _Mask4 = value
            End Set
        End Property

        Public Property Mask5() As String
            Get
                Return _Mask5
            End Get
            Set(ByVal value As String)
                _Mask5 = value
            End Set
        End Property

        Public Property Mask6() As String
            Get
                Return _Mask6
            End Get
            Set(ByVal value As String)
                _Mask6 = value
            End Set
        End Property

        Public Property Mask7() As String
            Get
                Return _Mask7
            End Get
            Set(ByVal value As String)
                _Mask7 = value
            End Set
        End Property

        Public Property Mask8() As String
            Get
                Return _Mask8
            End Get
            Set(ByVal value As String)
                _Mask8 = value
            End Set
        End Property

        Public Property Mask9() As String
            Get
                Return _Mask9
            End Get
            Set(ByVal value As String)
                _Mask9 = value
            End Set
        End Property

        Public Property ProjAnalysis() As String
            Get
                Return _ProjAnalysis
            End Get
            Set(ByVal value As String)
                _ProjAnalysis = value
            End Set
        End Property

        Public Property ProjCode() As String
            Get
                Return _ProjCode
            End Get
            Set(ByVal value As String)
                _ProjCode = value
            End Set
        End Property

        Public Property ProjCostCentre() As String
            Get
                Return _ProjCostCentre
            End Get
            Set(ByVal value As String)
                _ProjCostCentre = value
            End Set
        End Property

        Public Property ProjStatus() As String
            Get
                Return _ProjStatus
            End Get
            Set(ByVal value As String)
                _ProjStatus = value
            End Set
        End Property

        Public Property ProjType() As String
            Get
                Return _ProjType
            End Get
            Set(ByVal value As String)
                _ProjType = value
            End Set
        End Property

        ''' <summary>
        ''' Each SpareN property below pairs with its own _SpareN field in the same way, with no
        ''' default other than the "" set on the field.
        ''' </summary>
        Public Property Spare1() As String
            Get
                Return _Spare1
            End Get
            Set(ByVal value As String)
                _Spare1 = value
            End Set
        End Property

        Public Property Spare2() As String
            Get
                Return _Spare2
            End Get
            Set(ByVal value As String)
                _Spare2 = value
            End Set
        End Property

        Public Property Spare3() As String
            Get
                Return _Spare3
            End Get
            Set(ByVal value As String)
                _Spare3 = value
            End Set
        End Property

        Public Property Spare4() As String
            Get
                Return _Spare4
            End Get
            Set(ByVal value As String)
                _Spare4 = value
            End Set
        End Property

        Public Property Spare5() As String
            Get
                Return _Spare5
            End Get
            Set(ByVal value As String)
                _Spare5 = value
            End Set
        End Property

        Public Property Spare6() As String
            Get
                Return _Spare6
            End Get
            Set(ByVal value As String)
                _Spare6 = value
            End Set
        End Property

    End Class

End Namespace
