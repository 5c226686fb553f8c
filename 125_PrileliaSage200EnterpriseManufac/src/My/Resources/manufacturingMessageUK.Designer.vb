Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class manufacturingMessageUK
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Prilelia.Sage200Enterprise.Manufacturing.manufacturingMessageUK", GetType(manufacturingMessageUK).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property CannotUseMultipleOfGivenQty() As String
            Get
                Return ResourceManager.GetString("CannotUseMultipleOfGivenQty", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCancelPurchaseOrderValue() As String
            Get
                Return ResourceManager.GetString("InvalidCancelPurchaseOrderValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCancelWorksOrderValue() As String
            Get
                Return ResourceManager.GetString("InvalidCancelWorksOrderValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidLinkedValue() As String
            Get
                Return ResourceManager.GetString("InvalidLinkedValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidReapplyOrderValue() As String
            Get
                Return ResourceManager.GetString("InvalidReapplyOrderValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidRecommendationLocation() As String
            Get
                Return ResourceManager.GetString("InvalidRecommendationLocation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidReplenishmentLocation() As String
            Get
                Return ResourceManager.GetString("InvalidReplenishmentLocation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidReplenishmentRule() As String
            Get
                Return ResourceManager.GetString("InvalidReplenishmentRule", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
