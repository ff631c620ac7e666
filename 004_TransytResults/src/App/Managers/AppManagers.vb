' Holds the application-wide window layout store, grid layout store, window manager registry and
' main form in shared fields. Initialize builds the stores from AppHost settings and
' AppState.FileManager, and it must run before any property is read, since until then each returns
' Nothing. The main form is set separately through SetMainForm.
Imports App.Common
Imports App.GridLayouts
Imports App.MatrixView
Imports App.WindowLayouts

Namespace App.Managers
	Friend Class AppManagers
		Public Sub New()
		End Sub

		Public Shared Sub Initialize()
			windowLayouts = New WindowLayoutStore(AppHost.SettingsFramework, AppHost.ElvitroApplication.DefaultWindowLayouts)
			gridLayouts = New GridLayoutStore(AppHost.SettingsFramework)
			managerRegistry = New WindowManagerRegistry(AppState.FileManager)
		End Sub

		Private Shared managerRegistry As WindowManagerRegistry
		Private Shared gridLayouts As GridLayoutStore = Nothing
		Private Shared windowLayouts As WindowLayoutStore = Nothing
		Private Shared mainWindow As FrameworkGui.Forms.frmMain = Nothing
		''' <summary>
		''' Shared and writable by any caller; matrix views start with the Normal fill style.
		''' </summary>
		Public Shared MatrixFillStyle As FillStyle = FillStyle.Normal

		Public Shared ReadOnly Property GridLayoutManager() As GridLayoutStore
			Get
				Return gridLayouts
			End Get
		End Property

		''' <summary>Gets the <see cref="WindowLayoutStore"/>.</summary>
		Public Shared ReadOnly Property WindowLayoutsManager() As WindowLayoutStore
			Get
				Return windowLayouts
			End Get
		End Property

		Public Shared ReadOnly Property MainForm() As FrameworkGui.Forms.frmMain
			Get
				Return mainWindow
			End Get
		End Property

		Public Shared Sub SetMainForm(ByVal form As FrameworkGui.Forms.frmMain)
			mainWindow = form
		End Sub

		Public Shared ReadOnly Property WindowManagerManager() As WindowManagerRegistry
			Get
				Return managerRegistry
			End Get
		End Property
	End Class
End Namespace
