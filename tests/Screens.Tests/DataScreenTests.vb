Imports System.Reflection
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' The main window with the program's starter network (File > New) plus a link and a pedestrian
''' crossing, so that every data screen has an item to show.
''' </summary>
Public Class MainWindowFixture
    Implements IDisposable

    Public ReadOnly MainWindow As TRANSYT_GUI.Forms.frmTRANSYT
    Public ReadOnly File As DataFileTransyt

    Public Sub New()
        ProgramServices.Start()
        ' A user who has run the program before: no welcome wizard, no usage question.
        App.Startup.AppState.settings.ShowWelcomeScreen = False
        App.Startup.AppState.settings.UsageTrackingRunCount = -1
        MainWindow = New TRANSYT_GUI.Forms.frmTRANSYT()
        File = New DataFileTransyt(True)
        Dim network As Network = File.TransytData.Network
        Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of Link)(File, network.Links, True)
        Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of PedestrianCrossing)(File, network.PedestrianCrossings, True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(File, True)
        MainWindow.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MainWindow.Close()
    End Sub
End Class

''' <summary>
''' Each data screen opens from the main window on the file, and an edit typed into one of its
''' bound fields (or pasted into its grid) reaches the data file.
''' </summary>
Public Class DataScreenTests
    Implements IClassFixture(Of MainWindowFixture)

    Private ReadOnly _main As TRANSYT_GUI.Forms.frmTRANSYT
    Private ReadOnly _file As DataFileTransyt
    Private ReadOnly _network As Network

    Public Sub New(ByVal fixture As MainWindowFixture)
        _main = fixture.MainWindow
        _file = fixture.File
        _network = _file.TransytData.Network
    End Sub

#Region "Helpers"

    ''' <summary>A toolbar button or menu item of the main window, by name (some are protected).</summary>
    Private Function MainItem(ByVal name As String) As ToolStripItem
        Dim type As Type = _main.GetType()
        While type IsNot Nothing
            Dim member As PropertyInfo = type.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If member IsNot Nothing Then Return CType(member.GetValue(_main), ToolStripItem)
            type = type.BaseType
        End While
        Throw New ArgumentException(name)
    End Function

    ''' <summary>Clicks a main window item and returns the newest window of the type for the file.</summary>
    Private Function Open(Of T As Form)(ByVal itemName As String) As T
        MainItem(itemName).PerformClick()
        Application.DoEvents()
        Return OpenWindow(Of T)()
    End Function

    Private Function OpenWindow(Of T As Form)() As T
        Return App.Managers.AppManagers.WindowManagerManager.GetWindowManager(_file).windows.OfType(Of T)().Last()
    End Function

    Private Shared Iterator Function Fields(ByVal container As System.Windows.Forms.Control) As IEnumerable(Of ns135.XMLControl)
        For Each child As System.Windows.Forms.Control In container.Controls
            If TypeOf child Is ns135.XMLControl Then
                Yield CType(child, ns135.XMLControl)
            Else
                For Each field In Fields(child)
                    Yield field
                Next
            End If
        Next
    End Function

    ''' <summary>Types into the text field with the Tag path, as the user does, and leaves it.</summary>
    Private Shared Sub TypeInto(ByVal screen As Form, ByVal tag As String, ByVal text As String)
        TypeInto(Fields(screen).Single(Function(field) tag.Equals(field.Tag)), text)
    End Sub

    Private Shared Sub TypeInto(ByVal field As ns135.XMLControl, ByVal text As String)
        Dim box As ns135.XMLTextbox = CType(field, ns135.XMLTextbox)
        Assert.NotNull(box.Validator)
        Assert.True(box.InputBox.Enabled)
        box.InputBox.Text = text
        Assert.True(box.ValidateValue())
    End Sub

    ''' <summary>The text field of the data editor that shows the data item.</summary>
    Private Shared Function FieldOf(ByVal screen As Form, ByVal item As Core.IHierarchyNode) As ns135.XMLControl
        Return Fields(screen).Single(Function(field) field.Validator IsNot Nothing AndAlso field.Validator.DataItem Is item)
    End Function

    ''' <summary>Pastes text into a grid cell, at the column with the heading and the row.</summary>
    Private Shared Sub PasteInto(ByVal grid As FrameworkGui.Controls.DataGrid.DataGrid, ByVal heading As String, ByVal row As Integer, ByVal text As String)
        Dim view As DataGridView = grid.Controls.OfType(Of DataGridView)().Single()
        Dim column As Integer = view.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = heading).Index
        grid.PasteFromText(text, True, column, row)
    End Sub

#End Region

    <Fact>
    Public Sub MainData()
        Dim screen As ns31.frmMainData = Open(Of ns31.frmMainData)("cmdCommonData")
        TypeInto(screen, "*/FileDescription/Title", "Town centre")
        Assert.Equal("Town centre", _file.TransytData.FileDescription.Title.Value)
    End Sub

    <Fact>
    Public Sub ControllerStreamData()
        Dim screen As ns34.frmControllerStreamData = Open(Of ns34.frmControllerStreamData)("cmdSignalsData")
        TypeInto(screen, "LIST:CONTROLLERSTREAM/Name", "High St junction")
        Assert.Contains(_network.ControllerStreams.ControllerStreams, Function(stream) stream.Name.Value = "High St junction")
    End Sub

    <Fact>
    Public Sub LinkData()
        Dim link As Link = _network.Links.Links.Single()
        _file.SelectedItems.SetActiveDataNode(Nothing, link)
        Dim screen As ns32.frmLinkData = Open(Of ns32.frmLinkData)("cmdLinksData")
        TypeInto(screen, "LIST:LINK/Name", "Station Rd")
        Assert.Equal("Station Rd", link.Name.Value)
    End Sub

    <Fact>
    Public Sub PedestrianData()
        Dim crossing As PedestrianCrossing = _network.PedestrianCrossings.PedestrianCrossings.Single()
        _file.SelectedItems.SetActiveDataNode(Nothing, crossing)
        Dim screen As ns32.frmPedestrianData = Open(Of ns32.frmPedestrianData)("cmdPedcrossingData")
        TypeInto(screen, "LIST:LINK/Name", "School crossing")
        Assert.Equal("School crossing", crossing.Name.Value)
    End Sub

    <Fact>
    Public Sub TrafficStreamData()
        Dim stream As TrafficStream = _network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        _file.SelectedItems.SetActiveDataNode(Nothing, stream)
        Dim screen As ns33.frmTrafficStreamData = Open(Of ns33.frmTrafficStreamData)("cmdTrafficstreamsData")
        TypeInto(screen, "LIST:TRAFFICSTREAM/Name", "Northbound")
        Assert.Equal("Northbound", stream.Name.Value)
    End Sub

    <Fact>
    Public Sub OdMatrixData()
        Dim screen = Open(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)("cmdOdmatrixData")
        TypeInto(screen, "LIST:ODMATRIX/Name", "Morning peak")
        Assert.Equal("Morning peak", _network.ODMatrices.ODMatrixs.Single().Name.Value)
    End Sub

    <Fact>
    Public Sub FuelParameters()
        Dim screen As ns31.frmFuelParameters = Open(Of ns31.frmFuelParameters)("mnuFuelConsumption")
        Dim enable As ns135.XmlCheckboxField = CType(Fields(screen).Single(Function(field) "*/Options/ModelAndResults/EnableFuelConsumption".Equals(field.Tag)), ns135.XmlCheckboxField)
        Dim before As Boolean = _file.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value
        enable._check.Checked = Not enable._check.Checked
        Assert.NotEqual(before, _file.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value)
    End Sub

End Class
