Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class IAPMessages
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Alberix.IAP.IAPMessages", GetType(IAPMessages).Assembly)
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
        
        Friend Shared ReadOnly Property E001() As String
            Get
                Return ResourceManager.GetString("E001", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property F001() As String
            Get
                Return ResourceManager.GetString("F001", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L001() As String
            Get
                Return ResourceManager.GetString("L001", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L002() As String
            Get
                Return ResourceManager.GetString("L002", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L003() As String
            Get
                Return ResourceManager.GetString("L003", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L004() As String
            Get
                Return ResourceManager.GetString("L004", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property L005() As String
            Get
                Return ResourceManager.GetString("L005", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P001() As String
            Get
                Return ResourceManager.GetString("P001", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P002() As String
            Get
                Return ResourceManager.GetString("P002", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P003() As String
            Get
                Return ResourceManager.GetString("P003", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P004() As String
            Get
                Return ResourceManager.GetString("P004", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P005() As String
            Get
                Return ResourceManager.GetString("P005", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P006() As String
            Get
                Return ResourceManager.GetString("P006", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P007() As String
            Get
                Return ResourceManager.GetString("P007", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property P008() As String
            Get
                Return ResourceManager.GetString("P008", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U001() As String
            Get
                Return ResourceManager.GetString("U001", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U002() As String
            Get
                Return ResourceManager.GetString("U002", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U003() As String
            Get
                Return ResourceManager.GetString("U003", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U004() As String
            Get
                Return ResourceManager.GetString("U004", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U005() As String
            Get
                Return ResourceManager.GetString("U005", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U006() As String
            Get
                Return ResourceManager.GetString("U006", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U007() As String
            Get
                Return ResourceManager.GetString("U007", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U008() As String
            Get
                Return ResourceManager.GetString("U008", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property U009() As String
            Get
                Return ResourceManager.GetString("U009", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
