Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class SPIText
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SPIServiceUpdate.SPIText", GetType(SPIText).Assembly)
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
        
        Friend Shared ReadOnly Property _112() As String
            Get
                Return ResourceManager.GetString("112", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2810() As String
            Get
                Return ResourceManager.GetString("2810", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2811() As String
            Get
                Return ResourceManager.GetString("2811", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2812() As String
            Get
                Return ResourceManager.GetString("2812", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2813() As String
            Get
                Return ResourceManager.GetString("2813", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2814() As String
            Get
                Return ResourceManager.GetString("2814", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2815() As String
            Get
                Return ResourceManager.GetString("2815", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2816() As String
            Get
                Return ResourceManager.GetString("2816", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2825() As String
            Get
                Return ResourceManager.GetString("2825", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2831() As String
            Get
                Return ResourceManager.GetString("2831", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2838() As String
            Get
                Return ResourceManager.GetString("2838", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2841() As String
            Get
                Return ResourceManager.GetString("2841", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3783() As String
            Get
                Return ResourceManager.GetString("3783", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3784() As String
            Get
                Return ResourceManager.GetString("3784", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3785() As String
            Get
                Return ResourceManager.GetString("3785", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3786() As String
            Get
                Return ResourceManager.GetString("3786", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3787() As String
            Get
                Return ResourceManager.GetString("3787", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3788() As String
            Get
                Return ResourceManager.GetString("3788", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3790() As String
            Get
                Return ResourceManager.GetString("3790", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3791() As String
            Get
                Return ResourceManager.GetString("3791", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3792() As String
            Get
                Return ResourceManager.GetString("3792", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3793() As String
            Get
                Return ResourceManager.GetString("3793", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3794() As String
            Get
                Return ResourceManager.GetString("3794", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3795() As String
            Get
                Return ResourceManager.GetString("3795", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3796() As String
            Get
                Return ResourceManager.GetString("3796", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3797() As String
            Get
                Return ResourceManager.GetString("3797", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3799() As String
            Get
                Return ResourceManager.GetString("3799", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3800() As String
            Get
                Return ResourceManager.GetString("3800", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3801() As String
            Get
                Return ResourceManager.GetString("3801", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3802() As String
            Get
                Return ResourceManager.GetString("3802", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3803() As String
            Get
                Return ResourceManager.GetString("3803", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3804() As String
            Get
                Return ResourceManager.GetString("3804", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3805() As String
            Get
                Return ResourceManager.GetString("3805", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3806() As String
            Get
                Return ResourceManager.GetString("3806", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3807() As String
            Get
                Return ResourceManager.GetString("3807", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3808() As String
            Get
                Return ResourceManager.GetString("3808", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3809() As String
            Get
                Return ResourceManager.GetString("3809", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3810() As String
            Get
                Return ResourceManager.GetString("3810", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3811() As String
            Get
                Return ResourceManager.GetString("3811", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
