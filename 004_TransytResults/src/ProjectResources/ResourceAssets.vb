' Exposes named images, one icon and three strings from an embedded resource set as typed
' read-only properties, then adds an application settings class and a module that forwards to its
' shared instance. Every resource property goes through the lazily built ResourceManager and
' passes the module-wide culture field, so setting Culture once changes the lookup for all later
' reads. The settings class holds one shared synchronized instance, and SettingsBridge.Settings
' returns that same instance, so code reaching settings by either path sees the same object and
' the same values.
Namespace ProjectResources

''' <summary>
''' HideModuleName lets callers reach each property through the namespace without writing the module
''' name, and DebuggerNonUserCode makes the debugger step over these members by default.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module ResourceAssets

    ''' <summary>
    ''' Cache for the manager. It stays Nothing until ResourceManager is first read, and after that
    ''' every lookup in this module reuses the one instance.
    ''' </summary>
    Private resourceMan As Global.System.Resources.ResourceManager
    ''' <summary>
    ''' Culture passed to every lookup in the module. While it is Nothing, the ResourceManager uses
    ''' the thread's current UI culture, so leaving it unset follows the user's display language.
    ''' </summary>
    Private resourceCulture As Global.System.Globalization.CultureInfo

    ''' <summary>
    ''' EditorBrowsable Advanced hides this member from default IntelliSense lists, but it stays
    ''' callable.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' ReferenceEquals compares with Nothing without invoking any overloaded equality, so
            ' the check reads only whether the field has been set.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must match the embedded resource set's manifest name exactly,
                ' without the .resources extension. If it differs, this constructor still succeeds
                ' and the first lookup throws MissingManifestResourceException instead. The
                ' module's own assembly is searched for the neutral resources, and satellite
                ' assemblies beside it are searched for other cultures.
                resourceMan = New Global.System.Resources.ResourceManager("TRANSYTNetcon.Resources", GetType(ResourceAssets).Assembly)
            End If
            ' Later calls return this instance without rebuilding it, so the manager's own cache
            ' of loaded resource sets carries across all the properties below.
            Return resourceMan
        End Get
    End Property

    ''' <summary>
    ''' Changing this affects every later property read in the module, because each read passes
    ''' resourceCulture. It does not change the thread's culture.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            ' Returns only the override. Nothing here does not mean no culture is used; it means
            ' the current UI culture applies.
            Return resourceCulture
        End Get
        Set(value As Global.System.Globalization.CultureInfo)
            ' Setting Nothing returns lookups to the current UI culture. A culture with no
            ' matching satellite falls back through its parent cultures to the neutral resources,
            ' for example fr-CA, then fr, then neutral.
            resourceCulture = value
        End Set
    End Property

    Friend ReadOnly Property _3dcube() As System.Drawing.Bitmap
        Get
            ' GetObject returns Nothing when no resource has this name, and CType then yields
            ' Nothing rather than failing. A resource stored under this name as some other type
            ' makes the cast throw InvalidCastException. Names are case-sensitive by default, so
            ' the string must match the resource key exactly.
            Return CType(ResourceManager.GetObject("_3dcube", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property AddTableHS() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("AddTableHS", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property arm_texts3() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("arm_texts3", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_bottleneck_link() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_bottleneck_link", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_bottleneck_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_bottleneck_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_controller_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_controller_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_giveway_bottleneck_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_giveway_bottleneck_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_giveway_link() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_giveway_link", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_giveway_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_giveway_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_local_location() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_local_location", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_local_matrix() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_local_matrix", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_ped_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_ped_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_sig_giveway_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_sig_giveway_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_sig_link() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_sig_link", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_sig_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_sig_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_sig_stream_ALT() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_sig_stream_ALT", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_unrestricted_link_new() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_unrestricted_link_new", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_unrestricted_stream() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_unrestricted_stream", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_widearea_location() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_widearea_location", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_add_widearea_matrix() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_add_widearea_matrix", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_link_arm_texts() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_link_arm_texts", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Links() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Links", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Main() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Main", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_move_lanes() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_move_lanes", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Nodes() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Nodes", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_ODFlows() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_ODFlows", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_runUnoptimised() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_runUnoptimised", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Scale() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Scale", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Signals() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Signals", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_Streams() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_Streams", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property btn_template_pic_tiny2() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("btn_template_pic_tiny2", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property cmdTrafficModelType_Image() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("cmdTrafficModelType_Image", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property EditInfo1() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("EditInfo1", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    ''' The only member typed as Icon rather than Bitmap. The cast must match how the resource is
    ''' stored, so changing either side alone makes this getter throw.
    ''' </summary>
    Friend ReadOnly Property ico_rotation() As System.Drawing.Icon
        Get
            Return CType(ResourceManager.GetObject("ico_rotation", resourceCulture), System.Drawing.Icon)
        End Get
    End Property

    Friend ReadOnly Property link_texts3() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("link_texts3", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property mnu_signals_t12() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("mnu_signals_t12", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property mnu_signals_t13() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("mnu_signals_t13", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property NetconTextSet_Lengths() As String
        Get
            ' GetString returns the text for the chosen culture, or Nothing when the key is
            ' absent. It throws InvalidOperationException if the key holds a value that is not a
            ' string.
            Return ResourceManager.GetString("NetconTextSet_Lengths", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property NetconTextSet_None() As String
        Get
            Return ResourceManager.GetString("NetconTextSet_None", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property NetconTextSet_Standard() As String
        Get
            Return ResourceManager.GetString("NetconTextSet_Standard", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property ODmatrix() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ODmatrix", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property OK() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("OK", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property openfolderHS() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("openfolderHS", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property openfolderHS1() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("openfolderHS1", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_arm_texts() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_arm_texts", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_camera() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_camera", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_card_viewer() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_card_viewer", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_cyop() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_cyop", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_demand_set() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_demand_set", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_editIG() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_editIG", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_fastforward() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_fastforward", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_goto() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_goto", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_graphs() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_graphs", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_IG() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_IG", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_info() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_info", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_link_flows() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_link_flows", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_link_timings() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_link_timings", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_OK() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_OK", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_Pause() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_Pause", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_play() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_play", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_question_mark_shadow() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_question_mark_shadow", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_record() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_record", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_redcross() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_redcross", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_reset() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_reset", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_run() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_run", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_show_options() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_show_options", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_stage_sequence() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_stage_sequence", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_stop() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_stop", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_summary_results() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_summary_results", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_TDD() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_TDD", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_xy_graph() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_xy_graph", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_Zoom() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_Zoom", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property pic_zoomrect() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("pic_zoomrect", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property redcross1() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("redcross1", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property T14_splash_2() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("T14_splash_2", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property template_pic_tiny() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("template_pic_tiny", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property Texts_3D() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Texts_3D", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    ''' Like every getter here, each read repeats the lookup through the shared manager. Callers
    ''' that use the image often can keep the returned Bitmap rather than reading the property in a
    ''' loop.
    ''' </summary>
    Friend ReadOnly Property elvitro_rgb() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("elvitro_rgb", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

End Module
End Namespace

Namespace My
<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.8.0.0")> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the new instance so that reads and writes of its values go through a
    ''' lock. The shared field is initialized once, when the class is first used, so every caller of
    ''' Default gets this same wrapped object.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

    ''' <summary>
    ''' The brackets are required because Default is a Visual Basic keyword.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Application scope makes this property read-only at run time, because application-scoped
    ''' values are not saved per user. The value comes from the application configuration file when
    ''' one is present, and otherwise from the default in this attribute. The WebServiceUrl special
    ''' setting marks it as the address used by a web service proxy.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor-news.example/services/Service.asmx")> _
    Public ReadOnly Property NewsFeeder_uk_co_bribebex_www_Service() As String
        Get
            ' The indexer looks up the value by property name, so this key must stay identical to
            ' the property name. A mismatch throws SettingsPropertyNotFoundException.
            Return CType(Me("NewsFeeder_uk_co_bribebex_www_Service"), String)
        End Get
    End Property
End Class
End Namespace

Namespace AppSettings
''' <summary>
''' Gives a short route to the settings object, in the same way as the My.Settings shortcut.
''' HideModuleName lets callers write AppSettings.Settings without the module name.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module SettingsBridge

    ''' <summary>
    ''' HelpKeyword ties F1 help on this member to the My.Settings topic and has no effect at run
    ''' time.
    ''' </summary>
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As My.MySettings
        Get
            ' Returns the shared synchronized instance rather than creating a new one, so values
            ' read here match those read through MySettings.Default.
            Return My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
