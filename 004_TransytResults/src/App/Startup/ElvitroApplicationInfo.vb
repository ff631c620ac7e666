' Supplies the application shell with this program's fixed settings by overriding its members. One
' product name feeds the display name, the news feed name and the major product list, and the file
' extension, open and save filters, schema, help files, comparer and test harness follow. The
' comparer and harness are made once per instance, and their properties return those same objects
' on every read. PcuFactor is the one member with logic: it climbs from a field to its nearest
' results ancestor.
Namespace App.Startup
''' <summary>
''' This program's values for the application shell: its product and module licences, data file
''' type, schema, help files and sort order.
''' </summary>
Friend Class ElvitroApplicationInfo
    Inherits App.Common.AppShell

    ''' <summary>
    ''' Changing this value changes the display name, the news feed name and the major product list
    ''' together.
    ''' </summary>
    Private Const MainProductName As String = "TRANSYT 16"

    ''' <summary>
    ''' Built with the instance and never replaced, so every caller of ComparerUniversal shares this
    ''' one comparer.
    ''' </summary>
    Private ReadOnly _comparer As New TransytSorting.HierarchyItemComparer
    Private ReadOnly _regressionTestHarness As New Global.TRANSYT.Utilities.RegressionTestHarnessTRANSYT

    Public Overrides ReadOnly Property ApplicationDisplayName As String
        Get
            Return MainProductName
        End Get
    End Property

    Public Overrides ReadOnly Property ApplicationNewsFeederName As String
        Get
            Return MainProductName
        End Get
    End Property

    Protected Overrides ReadOnly Property MajorProducts As IEnumerable(Of String)
        Get
            ' A one-element array, so this program declares a single major product.
            Return {MainProductName}
        End Get
    End Property

    ''' <summary>
    ''' The simulator links, each licensed on its own.
    ''' </summary>
    Protected Overrides ReadOnly Property ProductModules As IEnumerable(Of String)
        Get
            Return {"TRANSYT-VISSIM 2", "TRANSYT-AIMSUN 2"}
        End Get
    End Property

    ''' <summary>
    ''' The schema's root is the TRANSYTDATA element in the data file namespace.
    ''' </summary>
    Protected Overrides Function LoadSchema() As SchemaModel.SchemaLoader
        Return New SchemaModel.SchemaLoader("http://www.schemas.example/schemas/TRANSYT13FILE", "xs:schema/xs:element[@name='TRANSYTDATA']", "TRANSYTDATA", Global.TRANSYT.Resources.TRANSYT_Schema)
    End Function

    Public Overrides ReadOnly Property FileExtension As String
        Get
            Return ".t16"
        End Get
    End Property

    Public Overrides ReadOnly Property FileNameExtensionOpen As String
        Get
            ' The text after the bar is the file pattern, so a translation of this string should
            ' leave that part as it is.
            Return Localisation.Translator.Translate("TRANSYT 16 Files (*.t16)|*.t16")
        End Get
    End Property

    Public Overrides ReadOnly Property FileNameExtensionSave As String
        Get
            Return Localisation.Translator.Translate("TRANSYT 16 Files (*.t16)|*.t16")
        End Get
    End Property

    Public Overrides ReadOnly Property VersionsThatMustBeImported As String
        Get
            Return Localisation.Translator.Translate("TRANSYT 15 or earlier")
        End Get
    End Property

    Public Overrides ReadOnly Property HelpFilePdf As String
        Get
            Return "TRANSYT 16 User Guide.pdf"
        End Get
    End Property

    Public Overrides ReadOnly Property HelpOnlineUrl As String
        Get
            Return "http://www.software-vendor.example/TRANSYT/More"
        End Get
    End Property

    Public Overrides ReadOnly Property GlossaryFile As String
        Get
            Return GuiResources.UiResources.glossary_topics
        End Get
    End Property

    Public Overrides ReadOnly Property ComparerUniversal As OutlineGrouping.OutlineGroupComparer
        Get
            Return _comparer
        End Get
    End Property

    Public Overrides ReadOnly Property RegressionTestHarness As FileUpdateBatch.IFileHandler
        Get
            Return _regressionTestHarness
        End Get
    End Property

    ''' <summary>
    ''' The factor of the results item the field belongs to; 1 for a field outside any results.
    ''' </summary>
    Public Overrides Function PcuFactor(ByVal field As Core.IXmlTextSerializable) As Double
        ' The search starts at the field's parent, not the field itself.
        Dim node As Core.IModelObject = field.Parent
        Do While node IsNot Nothing
            ' The first results ancestor found wins, so a field inside nested results takes the
            ' factor of the innermost one.
            If TypeOf node Is TRANSYTDataModel.TRANSYTData.ILTSResults Then
                Return CType(node, TRANSYTDataModel.TRANSYTData.ILTSResults).Advanced.PCUFactor.Value
            End If
            node = node.Parent
        Loop
        ' Reached when the parent chain ends without a results ancestor; a factor of 1 leaves
        ' values unscaled.
        Return 1.0
    End Function

End Class
End Namespace
