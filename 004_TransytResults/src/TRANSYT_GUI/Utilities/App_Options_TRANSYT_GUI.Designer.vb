Option Strict On
Option Explicit On

Imports System.Xml

Namespace TRANSYT_GUI.Utilities

    Public Class App_Options_TRANSYT_GUI
        Inherits TRANSYT.Utilities.App_Options_TRANSYT


        Private Const catagory_general As String = "1. General"
        Private Const catagory_Localisation As String = "2. Localisation"
        Private Const catagory_reports As String = "3. Reports"
        Private Const catagory_netcon As String = "4. Junction/Network diagram"
        Private Const catagory_colours As String = "5. Colours"
        Private Const catagory_signals As String = "6. Signals"
        Private Const catagory_diagrams As String = "7. Diagrams"
        Private Const catagory_comparison As String = "8. Comparison Tool"
        Private Const catagory_aimsun As String = "9. Aimsun Plugin"

        Public Sub New()
            Import_ExternalReportOptions()
        End Sub

        Protected Overrides Sub ReloadLayouts()
            If Not App.Managers.AppManagers.GridLayoutManager Is Nothing Then App.Managers.AppManagers.GridLayoutManager.LoadLayouts()
            If Not App.Startup.AppState.ReportConfiguratorLayoutManager Is Nothing Then App.Startup.AppState.ReportConfiguratorLayoutManager.LoadLayouts()
        End Sub

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True"), Global.System.ComponentModel.BrowsableAttribute(False)>
        Public Property ShowWelcomeScreen() As Boolean
            Get
                Return CType(Me("ShowWelcomeScreen"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ShowWelcomeScreen") = value
            End Set
        End Property

#Region "LINKEDINPUTFILE"

#End Region

        <Annotations.LocalisedDisplayNameAttribute("Import Settings From External File"),
         Annotations.LocalisedDescriptionAttribute("This Imports Report and Custom Grids Settings from an External File."),
         Annotations.LocalisedCategoryAttribute(catagory_reports),
         Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.ComponentModel.BrowsableAttribute(True),
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ExternalSettings() As Boolean
            Get
                Return CType(Me("ExternalSettings"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ExternalSettings") = value
                If value = True Then
                    MsgBox(Localisation.Translator.Translate("Please note that you may need to restart the program to see the imported settings."), MsgBoxStyle.Information)
                End If
                Import_ExternalReportOptions()
            End Set
        End Property

        Public Class CustomFileNameEditor
            Inherits System.Windows.Forms.Design.FileNameEditor

            Public Overrides Function EditValue(context As ComponentModel.ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
                Using dialog As New OpenFileDialog()
                Dim CurrentPath As String = CType(value, String)
                Dim CurrentDirectory = ""
                Try
                    CurrentDirectory = IO.Path.GetDirectoryName(CurrentPath)
                Catch
                End Try
                If Not IO.File.Exists(CurrentPath) Then
                    CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                End If
                dialog.FileName = IO.Path.GetFileName(CurrentPath)
                dialog.CheckPathExists = True
                dialog.InitialDirectory = CurrentDirectory
                Dim result As DialogResult = dialog.ShowDialog
                If result = DialogResult.OK Then
                    Return dialog.FileName
                Else
                    Return CurrentPath
                End If
                End Using
            End Function
        End Class


        <Global.System.Configuration.UserScopedSettingAttribute(),
         Annotations.LocalisedDisplayNameAttribute("External Settings File"),
         Annotations.LocalisedDescriptionAttribute("Select the file from which External Settings will be imported.")> _
        <Global.System.ComponentModel.Browsable(True),
         Global.System.ComponentModel.Editor(GetType(CustomFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <Global.System.Configuration.DefaultSettingValueAttribute(""),
         Annotations.LocalisedCategoryAttribute(catagory_reports)> _
        Public Property ExternalSettingsFile() As String
            Get
                Return CStr(Me("ExternalSettingsFile"))
            End Get
            Set(ByVal value As String)
                If value <> "" Then
                    Me("ExternalSettingsFile") = value
                    Import_ExternalReportOptions()
                End If
            End Set
        End Property

        Private Sub clear_external_settings()
            Me.Grid_Layouts_External = CStr(Me.Properties("Grid_Layouts_External").DefaultValue) 'This resets the value of the setting to from the defult one stored in app.config

            Me.ReportConfigurator_Layouts_External = CStr(Me.Properties("ReportConfigurator_Layouts_External").DefaultValue) 'This resets the value of the setting to from the defult one stored in app.config

            Me.Save()
            ReloadLayouts()
        End Sub

        Public Sub Import_ExternalReportOptions()
            If ExternalSettings = False Then
                clear_external_settings()
                Exit Sub
            End If
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            Try
                doc.Load(ExternalSettingsFile)
            Catch
                MsgBox(Localisation.Translator.Translate(
                       "Warning: Unable to import settings from external file. Please check that the external settings file location is correct under User Preferences.  Please see the User Guide for details."), MsgBoxStyle.Exclamation)
                clear_external_settings()
                Exit Sub
            End Try
            Try
            Dim xlayout = doc.SelectSingleNode("//setting[@name='Grid_Layouts']/value")
            If xlayout IsNot Nothing Then
                xlayout.InnerXml = xlayout.InnerText 'Need to force the innertext to xml (otherwise it converts the xml into text)
                Me.Grid_Layouts_External = MakeLayoutReadonly(xlayout).InnerXml
            Else
                Me.Grid_Layouts_External = CStr(Me.Properties("Grid_Layouts_External").DefaultValue) 'This resets the value of the setting to from the defult one stored in app.config
            End If
            Dim x_reportconfigurator = doc.SelectSingleNode("//setting[@name='ReportConfigurator_Layouts']/value")
            If x_reportconfigurator IsNot Nothing Then
                x_reportconfigurator.InnerXml = x_reportconfigurator.InnerText 'Need to force the innertext to xml (otherwise it converts the xml into text)
                Me.ReportConfigurator_Layouts_External = MakeLayoutReadonly(x_reportconfigurator).InnerXml
            Else
                Me.ReportConfigurator_Layouts_External = CStr(Me.Properties("ReportConfigurator_Layouts_External").DefaultValue) 'This resets the value of the setting to from the defult one stored in app.config
            End If
            Catch ex As XmlException
                MsgBox(Localisation.Translator.Translate(
                       "Warning: Unable to import settings from external file. Please check that the external settings file location is correct under User Preferences.  Please see the User Guide for details."), MsgBoxStyle.Exclamation)
                clear_external_settings()
                Exit Sub
            End Try
            'Need to add the imported setting to the user preferences file;
            'otherwise these parameters will not be loaded into the program
            For Each prop As Configuration.SettingsProperty In Me.Properties
                If shouldCopyProperty(prop) Then
                    Dim iparam = doc.SelectSingleNode(String.Format("//setting[@name='{0}']/value", prop.Name))
                    If iparam IsNot Nothing Then
                        Me(prop.Name) = iparam.InnerText
                    End If
                End If
            Next
            Save()
        End Sub

        ''' <summary>
        ''' Determine if any of the preferences should be merged across
        ''' </summary>
        ''' <param name="prop"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function shouldCopyProperty(ByVal prop As Configuration.SettingsProperty) As Boolean
            For Each val As Object In prop.Attributes.Values
                If TypeOf (val) Is Framework.Utilities.App_Options.ImportFromExternal Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function MakeLayoutReadonly(ByVal xlayouts As XmlNode) As XmlNode
            For Each xlayout As XmlNode In xlayouts.SelectNodes("Layouts/Layout")
                xlayout.InnerXml &= "<External>True</External>"
            Next

            Return xlayouts
        End Function

        Public Overrides Sub PushSettingsIntoGlobalsWhereRequired()
            MyBase.PushSettingsIntoGlobalsWhereRequired()
        End Sub

    End Class
End Namespace
