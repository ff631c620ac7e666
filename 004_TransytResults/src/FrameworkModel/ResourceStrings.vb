' Gives typed access to the resources embedded in this assembly under the base name
' "FrameworkModel.Resources". ResourceManager builds one manager on its first read and returns
' that same instance afterwards. Culture holds an optional culture override that starts as
' Nothing.
Namespace FrameworkModel

<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleName(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Module ResourceStrings

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '<summary>
    '  Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The manager is keyed by the base name and by this module's assembly, so the
                ' embedded resource must carry exactly this name.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FrameworkModel.Resources", GetType(ResourceStrings).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Перезаписывает свойство CurrentUICulture текущего потока для всех
    '  обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            ' Module fields are shared, so setting this changes the stored culture for every
            ' caller at once.
            resourceCulture = value
        End Set
    End Property
End Module

End Namespace
