Namespace App.Common
''' <summary>
''' The running application as the framework sees it: its licences and demo mode, log, data-file
''' schema, version, temp folder, file types, help files and number formats. A product subclass
''' gives the product's own values; AppHost.ElvitroApplication holds the one instance.
''' </summary>
Friend MustInherit Class AppShell

    Private ReadOnly _tempFolder As App.Utilities.TempDirectory
    Private ReadOnly _version As App.Utilities.AppVersion
    Private ReadOnly _licences As Licensing.LicenceManager
    Private ReadOnly _log As DebugLogging.DebugLog
    Private ReadOnly _schema As SchemaModel.SchemaLoader

    ''' <summary>
    ''' The licences are checked before anything else reads Demo. Needs AppHost.SettingsFramework,
    ''' where the licence registration settings are kept.
    ''' </summary>
    Protected Sub New()
        _tempFolder = New App.Utilities.TempDirectory
        _version = New App.Utilities.AppVersion(GetType(AppShell).Assembly.GetName().Version)

        _licences = New Licensing.LicenceManager(AppHost.SettingsFramework, New Licensing.NetworkLicenceServer, MajorProducts, ProductModules)
        _licences.CheckLicences()

        _log = New DebugLogging.DebugLog(_tempFolder, _version, AssemblyDescription)
        _schema = LoadSchema()
    End Sub

#Region " Product "

    Public MustOverride ReadOnly Property ApplicationDisplayName As String
    ''' <summary>
    ''' The name the news service knows the product by.
    ''' </summary>
    Public MustOverride ReadOnly Property ApplicationNewsFeederName As String
    ''' <summary>
    ''' Licences the program checks; without one of them it runs in demonstration mode.
    ''' </summary>
    Protected MustOverride ReadOnly Property MajorProducts As IEnumerable(Of String)
    ''' <summary>
    ''' Licences of add-on modules, each checked on its own.
    ''' </summary>
    Protected MustOverride ReadOnly Property ProductModules As IEnumerable(Of String)
    Protected MustOverride Function LoadSchema() As SchemaModel.SchemaLoader

    ''' <summary>
    ''' The data file extension, with its dot.
    ''' </summary>
    Public MustOverride ReadOnly Property FileExtension As String
    Public MustOverride ReadOnly Property FileNameExtensionOpen As String
    Public MustOverride ReadOnly Property FileNameExtensionSave As String
    ''' <summary>
    ''' The earlier versions whose files are brought in through File > Import rather than opened.
    ''' </summary>
    Public MustOverride ReadOnly Property VersionsThatMustBeImported As String

    Public MustOverride ReadOnly Property HelpFilePdf As String
    Public MustOverride ReadOnly Property HelpOnlineUrl As String
    ''' <summary>
    ''' The glossary text, one "#glossarytopic:...#" ... "#endglossarytopic#" block per topic.
    ''' </summary>
    Public MustOverride ReadOnly Property GlossaryFile As String

    ''' <summary>
    ''' The order items are listed in outlines, grids and reports.
    ''' </summary>
    Public MustOverride ReadOnly Property ComparerUniversal As OutlineGrouping.OutlineGroupComparer
    Public MustOverride ReadOnly Property RegressionTestHarness As FileUpdateBatch.IFileHandler

    ''' <summary>
    ''' The passenger car units per vehicle that apply to a flow result field, for showing results
    ''' in vehicles.
    ''' </summary>
    Public MustOverride Function PcuFactor(ByVal field As Core.IXmlTextSerializable) As Double

#End Region

#Region " Licences and demo mode "

    Public ReadOnly Property Licences As Licensing.LicenceManager
        Get
            Return _licences
        End Get
    End Property

    ''' <summary>
    ''' True while no main product is registered: the program then runs in demonstration mode.
    ''' </summary>
    Public ReadOnly Property Demo As Boolean
        Get
            Return _licences.Registered <> Licensing.RegisterState.Registered
        End Get
    End Property

    ''' <summary>
    ''' A student licence marks outputs as student work. No student licence is held here.
    ''' </summary>
    Public ReadOnly Property Student As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Model runs are refused in demonstration mode.
    ''' </summary>
    Public ReadOnly Property AllowModelRunsInDemoMode As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property RegistrationHelpPdf As String
        Get
            Return "Licence Registration Guide.pdf"
        End Get
    End Property

#End Region

#Region " Log, version and folders "

    Public ReadOnly Property Log As DebugLogging.DebugLog
        Get
            Return _log
        End Get
    End Property

    Public ReadOnly Property Version As App.Utilities.AppVersion
        Get
            Return _version
        End Get
    End Property

    Public ReadOnly Property BuildDate As String
        Get
            Return IO.File.GetLastWriteTime(GetType(AppShell).Assembly.Location).ToShortDateString()
        End Get
    End Property

    Public ReadOnly Property BuildInfo As String
        Get
            Return App.FileLoading.SystemInfo.PlatformDescription()
        End Get
    End Property

    Public ReadOnly Property AssemblyDescription As String
        Get
            Return My.Application.Info.Description
        End Get
    End Property

    ''' <summary>
    ''' A folder of this run's own, removed when the program ends.
    ''' </summary>
    Public ReadOnly Property TempFolder As App.Utilities.TempDirectory
        Get
            Return _tempFolder
        End Get
    End Property

#End Region

#Region " Data "

    Public ReadOnly Property Schema As SchemaModel.SchemaLoader
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Values are stored in the data file rounded to this many decimal places.
    ''' </summary>
    Public ReadOnly Property DecimalPlacesDataFileInternal As Integer
        Get
            Return 6
        End Get
    End Property

    Public ReadOnly Property DecimalPlacesDisplayFormat As String
        Get
            Return "0.00"
        End Get
    End Property

    ''' <summary>
    ''' The window layouts offered before the user has saved any, as &lt;Layouts&gt; XML; empty for
    ''' none.
    ''' </summary>
    Public ReadOnly Property DefaultWindowLayouts As String
        Get
            Return String.Empty
        End Get
    End Property

#End Region

End Class
End Namespace
