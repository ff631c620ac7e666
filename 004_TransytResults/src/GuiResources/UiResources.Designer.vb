Namespace GuiResources
<Global.Microsoft.VisualBasic.HideModuleName()> _
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
 Global.System.Runtime.CompilerServices.CompilerGenerated()> _
Friend Module UiResources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TRANSYT_GUI.Resources", GetType(UiResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property active_sequence_indicator() As String
        Get
            Return ResourceManager.GetString("active_sequence_indicator", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property AddTableHS() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("AddTableHS", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Icon.
    '</summary>
    Friend ReadOnly Property APPLICATION_ICON_T16() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("APPLICATION_ICON_T16", resourceCulture)
            Return CType(obj, System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property Blank_OSCADY_PRO_File_Verion_1_2() As String
        Get
            Return ResourceManager.GetString("Blank_OSCADY_PRO_File_Verion_1_2", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_bottleneck_link() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_bottleneck_link", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_bottleneck_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_bottleneck_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_controller_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_controller_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_giveway_bottleneck_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_giveway_bottleneck_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_giveway_link() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_giveway_link", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_giveway_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_giveway_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_local_location() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_local_location", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_local_matrix() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_local_matrix", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_ped_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_ped_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_sig_giveway_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_sig_giveway_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_sig_link() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_sig_link", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_sig_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_sig_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_sig_stream_ALT() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_sig_stream_ALT", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_unrestricted_link_new() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_unrestricted_link_new", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_unrestricted_stream() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_unrestricted_stream", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_widearea_location() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_widearea_location", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_add_widearea_matrix() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_add_widearea_matrix", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_link_arm_texts() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_link_arm_texts", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Links() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Links", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Main() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Main", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_move_lanes() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_move_lanes", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Nodes() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Nodes", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_ODFlows() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_ODFlows", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_runUnoptimised() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_runUnoptimised", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Scale() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Scale", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Signals() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Signals", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_Streams() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_Streams", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property btn_template_pic_tiny2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("btn_template_pic_tiny2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property cmdTrafficModelType_Image() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("cmdTrafficModelType_Image", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property EditInfo1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("EditInfo1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property first_stage_indicator() As String
        Get
            Return ResourceManager.GetString("first_stage_indicator", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Icon.
    '</summary>
    Friend ReadOnly Property folderopen() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("folderopen", resourceCulture)
            Return CType(obj, System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property French_Translation() As String
        Get
            Return ResourceManager.GetString("French_Translation", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property glossary_topics() As String
        Get
            Return ResourceManager.GetString("glossary_topics", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Icon.
    '</summary>
    Friend ReadOnly Property ico_rotation() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("ico_rotation", resourceCulture)
            Return CType(obj, System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Byte[].
    '</summary>
    Friend ReadOnly Property LinSig_3_report_template() As Byte()
        Get
            Dim obj As Object = ResourceManager.GetObject("LinSig_3_report_template", resourceCulture)
            Return CType(obj, Byte())
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property mnu_signals_t12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("mnu_signals_t12", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property mnu_signals_t13() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("mnu_signals_t13", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property ODmatrix() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("ODmatrix", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property OK() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("OK", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property openfolderHS() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("openfolderHS", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property openfolderHS1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("openfolderHS1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_camera() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_camera", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_card_viewer() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_card_viewer", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_cyop() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_cyop", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_demand_set() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_demand_set", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_editIG() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_editIG", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_fastforward() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_fastforward", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_goto() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_goto", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_graphs() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_graphs", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_IG() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_IG", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_link_flows() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_link_flows", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_link_timings() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_link_timings", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_OK() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_OK", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_Pause() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_Pause", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_play() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_play", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_question_mark_shadow() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_question_mark_shadow", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_redcross() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_redcross", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_reset() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_reset", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_run() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_run", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_show_options() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_show_options", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_stage_sequence() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_stage_sequence", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_stop() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_stop", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_summary_results() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_summary_results", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_TDD() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_TDD", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_xy_graph() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_xy_graph", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_Zoom() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_Zoom", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property pic_zoomrect() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("pic_zoomrect", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property Portugues_Translation() As String
        Get
            Return ResourceManager.GetString("Portugues_Translation", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property redcross() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("redcross", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string.
    '</summary>
    Friend ReadOnly Property Russian_Translation() As String
        Get
            Return ResourceManager.GetString("Russian_Translation", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property splash_new_logo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("splash_new_logo", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Icon.
    '</summary>
    Friend ReadOnly Property TDD() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("TDD", resourceCulture)
            Return CType(obj, System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property template_pic_tiny() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("template_pic_tiny", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property Texts_3D() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Texts_3D", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized resource of type System.Drawing.Bitmap.
    '</summary>
    Friend ReadOnly Property TRANSYT_balls_() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("TRANSYT_balls!", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
End Module
End Namespace
