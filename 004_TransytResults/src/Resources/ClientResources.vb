Namespace Resources
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module ClientResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Created on first use without a lock. Concurrent first calls may each build one, and
            ' the last assignment is kept.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must match the resource embedded in this assembly, or lookups
                ' throw MissingManifestResourceException.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NewsFeederClient.Resources", GetType(ClientResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            ' Nothing, the default, makes lookups use the current thread's CurrentUICulture.
            resourceCulture = value
        End Set
    End Property

    '''<summary>
    '''  Looks up the product key used for the news feed.
    '''</summary>
    Friend ReadOnly Property ProductNewsFeederInput() As String
        Get
            ' Returns Nothing when the key is not found in any culture fallback.
            Return ResourceManager.GetString("ProductNewsFeederInput", resourceCulture)
        End Get
    End Property
End Module
End Namespace
