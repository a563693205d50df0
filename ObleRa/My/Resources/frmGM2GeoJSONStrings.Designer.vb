Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class frmGM2GeoJSONStrings
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ObleRa.frmGM2GeoJSONStrings", GetType(frmGM2GeoJSONStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups used by this strongly typed resource class.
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
        
        Friend Shared ReadOnly Property msgDataLoadError() As String
            Get
                Return ResourceManager.GetString("msgDataLoadError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property msgExportSuccessful() As String
            Get
                Return ResourceManager.GetString("msgExportSuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property msgNumberError() As String
            Get
                Return ResourceManager.GetString("msgNumberError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property msgSelectFeatureError() As String
            Get
                Return ResourceManager.GetString("msgSelectFeatureError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property msgSelectiontypeError() As String
            Get
                Return ResourceManager.GetString("msgSelectiontypeError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property msgSelectLegentryError() As String
            Get
                Return ResourceManager.GetString("msgSelectLegentryError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleDataLoadError() As String
            Get
                Return ResourceManager.GetString("tleDataLoadError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleExportSuccessful() As String
            Get
                Return ResourceManager.GetString("tleExportSuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleNumberError() As String
            Get
                Return ResourceManager.GetString("tleNumberError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleSaveDialog() As String
            Get
                Return ResourceManager.GetString("tleSaveDialog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleSelectFeatureError() As String
            Get
                Return ResourceManager.GetString("tleSelectFeatureError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleSelectionTypeError() As String
            Get
                Return ResourceManager.GetString("tleSelectionTypeError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property tleSelectLegentryError() As String
            Get
                Return ResourceManager.GetString("tleSelectLegentryError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property txtDialogFilter() As String
            Get
                Return ResourceManager.GetString("txtDialogFilter", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
