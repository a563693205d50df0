Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class GM2GeoJSON2GM
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ObleRa.GM2GeoJSON2GM", GetType(GM2GeoJSON2GM).Assembly)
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
        
        Friend Shared ReadOnly Property errmsgEmptyRecordset() As String
            Get
                Return ResourceManager.GetString("errmsgEmptyRecordset", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgFeatureCollectionNotSupported() As String
            Get
                Return ResourceManager.GetString("errmsgFeatureCollectionNotSupported", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgGCInGCNotSupported() As String
            Get
                Return ResourceManager.GetString("errmsgGCInGCNotSupported", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgGeometryTypeNotSupported() As String
            Get
                Return ResourceManager.GetString("errmsgGeometryTypeNotSupported", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgGeometryTypeUnknown() As String
            Get
                Return ResourceManager.GetString("errmsgGeometryTypeUnknown", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgNoGeometryFound() As String
            Get
                Return ResourceManager.GetString("errmsgNoGeometryFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property errmsgNonvalidGeojsonSyntax() As String
            Get
                Return ResourceManager.GetString("errmsgNonvalidGeojsonSyntax", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
