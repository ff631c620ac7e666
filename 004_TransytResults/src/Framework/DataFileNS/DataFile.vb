Imports System.IO
Imports System.Xml
Imports ActiveDataNavigation
Imports Animation
Imports App.Common
Imports App.FileLoading
Imports App.Serialization
Imports App.Utilities
Imports AuditTrail
Imports BendContracts
Imports Core
Imports DataFileRules
Imports DefaultBehaviour
Imports DemandSets
Imports Framework.DataFileNS.DataSets
Imports Framework.FrameworkData
Imports Localisation
Imports SchemaModel
Imports UndoManagement
Imports Utilities
Imports ValidationResults

Namespace Framework.DataFileNS

    ''' <summary>File class for a datafile, used for all saving and loading of xml data and used to hold active file information.</summary>
    Public MustInherit Class DataFile
        Implements IDisposable

#Region "Fields"

        Public UpdatesEnabled As Boolean = True
        Public AutoRecalculate As Boolean = True
        Private _colour As Color = Color.Navy
        Private _fileName As New DocumentFile()
        Private _selectedItems As New ActiveDataFieldNavigator(Me)
        ''' <summary>
        ''' WithEvents connects the undo stack events to OnUndoStackChanged. The number of undo
        ''' points comes from the application settings.
        ''' </summary>
        Protected WithEvents _undoManager As New NetworkUndoManager(AppHost.SettingsFramework.MaxUndoPoints, Me)
        Private _dirty As Boolean = False
        Protected _analysisSetManager As AnalysisDataSetManager = Nothing
        Protected _demandSetCollection As New DemandDataSetManager(Me)
        Protected _resultsSetManager As ResultDataSetManager = Nothing
        Protected _timeSegmentController As TimeSegmentController
        Protected _animationController As SimulationClock = Nothing
        Protected _unitRegistry As New UnitsCatalogue()
        Private _validator As New FileValidator(Me)
        ''' <summary>
        ''' True only while Save is repeating itself after an out-of-memory failure.
        ''' </summary>
        Private _retryingSave As Boolean = False
        Private _runner As New ModelRunner(Me)
        ''' <summary>
        ''' When True, refreshes skip revalidation.
        ''' </summary>
        Public ValidationSuppressed As Boolean = False
        Private _isDisposed As Boolean

#End Region

#Region "Members supplied by derived classes"

        Public MustOverride ReadOnly Property Data As INetworkFile

        Public MustOverride ReadOnly Property EventLogManager As AuditLogBase

        ''' <summary>
        ''' Called on every creation path after the data is loaded, before the set managers are
        ''' told.
        ''' </summary>
        Protected MustOverride Sub FinishLoad()

        Protected MustOverride Sub LoadFromXml(ByVal xmlDocument As XmlDocument)

        Protected MustOverride Sub CreateNewData()

        Protected MustOverride Sub LoadFromDataModel(ByVal data As INetworkFile)

        ''' <summary>
        ''' Called for every data change that does not force a hard refresh by itself; returning
        ''' True upgrades it to hard.
        ''' </summary>
        Public MustOverride Function RequiresRefresh(ByVal node As IHierarchyNode, ByVal senderObject As Object) As Boolean

        Public MustOverride Sub ReleaseResources()

        Public MustOverride Function Clone() As DataFile

        ''' <summary>
        ''' Must set the analysis set, time segment and results set managers. Initialise throws if
        ''' the first two are missing and uses the third without a check.
        ''' </summary>
        Protected MustOverride Sub InitialiseManagers()

        Public MustOverride Function FindByName(ByVal name As String) As IIntersection

        Public MustOverride Function EnumerateObjects() As IEnumerable(Of IIntersection)

        Public MustOverride Function GetDataSetCount() As Integer

        Public MustOverride Function GetResultSetCount() As Integer

        Public MustOverride Function GetSchemaRoot() As StageTransitionSetting

        Public MustOverride Function GetNamedSetting(ByVal name As String) As SchemaElement

        Public MustOverride Sub ApplyPendingChanges()

        Public MustOverride Sub OnClosing()

#End Region

#Region "Events"

        Public Delegate Sub RefreshFileDataHandler(ByVal hard As Boolean, ByVal activatedBy As Object)
        Public Delegate Sub RefreshFileDataStartHandler(ByVal hard As Boolean, ByVal activatedBy As Object)
        Public Delegate Sub RefreshFileDataEndHandler(ByVal hard As Boolean, ByVal activatedBy As Object)
        Public Delegate Sub DirtyStatusChangedHandler()
        Public Delegate Sub ActivateChangedHandler(ByVal active As Boolean)

        ''' <summary>Tells anyone who is interested that they need to refresh data after something has happened.</summary>
        Public Event RefreshFileData As RefreshFileDataHandler

        ''' <summary>Occurs just before the refresh starts updating things.</summary>
        Public Event RefreshFileDataStart As RefreshFileDataStartHandler

        Public Event RefreshFileDataEnd As RefreshFileDataEndHandler

        Public Event DirtyStatusChanged As DirtyStatusChangedHandler

        Public Event ActivateChanged As ActivateChangedHandler

#End Region

#Region "Properties"

        Public Property Colour() As Color
            Get
                Return Me._colour
            End Get
            Set(ByVal value As Color)
                Me._colour = value
            End Set
        End Property

        Public ReadOnly Property FileName() As DocumentFile
            Get
                Return Me._fileName
            End Get
        End Property

        Public ReadOnly Property Dirty() As Boolean
            Get
                Return Me._dirty
            End Get
        End Property

        Public Overridable ReadOnly Property Runner() As ModelRunner
            Get
                Return Me._runner
            End Get
        End Property

        Public ReadOnly Property SelectedItems() As ActiveDataFieldNavigator
            Get
                Return Me._selectedItems
            End Get
        End Property

        Public ReadOnly Property UnitManager() As UnitsCatalogue
            Get
                Return Me._unitRegistry
            End Get
        End Property

        Public ReadOnly Property UndoManager() As NetworkUndoManager
            Get
                Return Me._undoManager
            End Get
        End Property

        Public ReadOnly Property Validator() As FileValidator
            Get
                Return Me._validator
            End Get
        End Property

        Public ReadOnly Property AnalysisSetManager() As AnalysisDataSetManager
            Get
                Return Me._analysisSetManager
            End Get
        End Property

        Public ReadOnly Property DemandSetManager() As DemandDataSetManager
            Get
                Return Me._demandSetCollection
            End Get
        End Property

        Public ReadOnly Property ResultsSetManager() As ResultDataSetManager
            Get
                Return Me._resultsSetManager
            End Get
        End Property

        Public ReadOnly Property TimeSegmentManager() As TimeSegmentController
            Get
                Return Me._timeSegmentController
            End Get
        End Property

        Public ReadOnly Property Animator() As SimulationClock
            Get
                Return Me._animationController
            End Get
        End Property

        Public Overridable Function CanEdit() As Boolean
            Return True
        End Function

        Public Overridable ReadOnly Property DrivingSide() As YesNoChoice
            Get
                Return YesNoChoice.No
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>Creates a data file in memory from the unmodified application template file.</summary>
        ''' <param name="generateHelloWorld"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal generateHelloWorld As Boolean)
            MyBase.New()

            AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Create Data File from Blank"), True)
            Me.Initialise(hard:=True, silent:=False, xmlDocument:=Nothing, data:=Nothing)

            ' Defaults and OnCreated apply only to new files that request them. Plain blank files
            ' get only the refresh from Initialise.
            If generateHelloWorld Then

                'Set up some optional stuff once first run is completed
                Me.InitialiseDefaults()
                Me.OnCreated()

            End If

        End Sub

        ''' <summary>Creates a data file in memory from a file on disk</summary>
        ''' <param name="fileName"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal fileName As String, ByVal silent As Boolean)

            MyBase.New()

            AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Create Data File from Real File: {0}", fileName), True)
            ' The path is stored before the existence check, so it is kept even when loading
            ' fails.
            Me.FileName.FileName = fileName

            If Not IO.File.Exists(fileName) Then Throw New Exception("File not found")

            '' Try loading the document as xml
            Dim newToOldXML As New Xml.XmlDocument
            Try
                newToOldXML.Load(OpenFileStream(fileName))
            Catch ex As Xml.XmlException
                Throw New Exception(String.Format(Translator.Translate("Unable to load the file because of a parsing error: {0}{1}"), vbCrLf & vbCrLf, ex.Message))
            Catch ex As Exception
                ' Any failure other than an XML parse error is reported as a file in the wrong
                ' format, pointing the user to Import.
                Throw New Exception(String.Format(Translator.Translate("Error loading data file.{0}{0}The file does not appear to be in {1} format. (To open a {2} file please use the File>Import menu.){0}{0}Internal Error: {3}"), vbCrLf, My.Application.Info.Title, AppHost.ElvitroApplication.VersionsThatMustBeImported, ex.Message))
            End Try

            ' Initialise the data based on the xml data given
            Me.Initialise(hard:=True, silent:=silent, xmlDocument:=newToOldXML, data:=Nothing)

            ' A freshly loaded file starts with no unsaved changes. DirtyStatusChanged is not
            ' raised for this reset.
            Me._dirty = False

        End Sub

        ''' <summary>Creates a data file in memory from the specified xml.</summary>
        ''' <param name="fileData">The XML to base the in-memory data file on</param>
        Private Sub New(ByVal fileData As XmlDocument, ByVal silent As Boolean)
            MyBase.New()

            AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Create Data File from existing XML Document"), True)

            ' Initialise the data based on the xml data given
            Me.Initialise(hard:=True, silent:=silent, xmlDocument:=fileData, data:=Nothing)

            Me._dirty = False

        End Sub

        ''' <summary>Instantiates a NEW data file using a copy from the specified data</summary>
        ''' <param name="dataFileIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal dataFileIn As DataFile, ByVal silent As Boolean)

            AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Create Data File from existing Data File"), True)

            ' No XML is passed, so hard:=False changes nothing here. The dirty flag is not reset
            ' on this path, unlike the other constructors.
            Me.Initialise(hard:=False, silent:=silent, xmlDocument:=Nothing, data:=dataFileIn.Data)

        End Sub

        ''' <summary> Get the XML data as an XML document. </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SerialiseToXml() As XmlDocument

            Dim output As New XmlDocument

            ' This serialises the same way as Save but returns the XML uncompressed.
            output.Load(DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(Me.Data))

            Return output

        End Function

#End Region

#Region "Initialise"

        ''' <summary>Runs initialisation code for this data file.</summary>
        ''' <param name="hard"></param>
        ''' <param name="silent"></param>
        ''' <param name="xmlDocument"></param>
        ''' <param name="data"></param>
        ''' <remarks></remarks>
        Private Sub Initialise(ByVal hard As Boolean, ByVal silent As Boolean, ByVal xmlDocument As XmlDocument, ByVal data As INetworkFile)

            ' Check we have a data manager
            Me.InitialiseManagers()
            ' Check that an AnalysisDataSetManager exists
            If Me._analysisSetManager Is Nothing Then
                Throw New Exception("Missing Data File Analysis Set Manager")
            End If
            ' Check for a TimesegmentManager
            If Me._timeSegmentController Is Nothing Then
                Throw New Exception("Missing Data File Timesegment Manager")
            End If

            ' Initialise with some useful data
            If xmlDocument Is Nothing And data Is Nothing Then
                ' We want to start from scratch

                ' Create new hierarchy
                Me.CreateNewData()

                ' Setup some User Variable Defaults
                Me.Data.AttVersion.Value = AppHost.ElvitroApplication.Version.VersionText()
                ' Marks the file as created from scratch rather than loaded.
                Me.Data.AttFileOrigin.Value = "New"
                Me.Data.Mode.AdvancedMode.Value = AppHost.SettingsFramework.AdvancedModeByDefault

            Else
                ' We are initialising with something.
                If Not xmlDocument Is Nothing Then
                    ' We have XMLData

                    ' Home grown fixes, to be done before load
                    If hard Then
                        ' In Initialise, hard only decides whether the fixer runs. It runs before
                        ' validation and loading, so both see the fixed document.
                        XmlHelpers.UtilXmlFixer.FixIfRequired(silent, xmlDocument)
                    End If

                    ' Home grown validation
                    XmlHelpers.UtilXmlValidation.ValidateDocument(True, silent, xmlDocument)

                    ' Create a hierarchy from the XML
                    If Not silent Then
                        AppState.StatusManager.ShowStatus(Translator.Translate("Initialising data..."), True)
                    End If
                    Me.LoadFromXml(xmlDocument)
                    If Not silent Then
                        AppState.StatusManager.ResetStatus()
                    End If

                    ' Check the product edition
                    Me.CheckEdition(silent)

                End If

                ' If both XML and a data model are given, the XML loads first and the data model
                ' second.
                If Not data Is Nothing Then
                    ' We have a Datamodel Object

                    If Not silent Then
                        AppState.StatusManager.ShowStatus(Translator.Translate("Initialising data..."), True)
                    End If
                    Me.LoadFromDataModel(data)
                    If Not silent Then
                        AppState.StatusManager.ResetStatus()
                    End If
                End If

            End If

            ' Parts of the initialise that must ALWAYS be called
            Me.FinishLoad()

            Me.AnalysisSetManager.OnDataLoaded()
            Me.DemandSetManager.OnDataLoaded()
            Me.ResultsSetManager.OnDataLoaded()

            Me.RaiseRefresh(True, Me)

        End Sub

        ''' <summary>Performs checks for files which should be opened in this version of the program.</summary>
        ''' <param name="silent"></param>
        ''' <remarks></remarks>
        Public Sub CheckEdition(ByVal silent As Boolean)

            ' Check this is not a student file
            If Not AppHost.ElvitroApplication.Student Then
                ' Only non-student builds reject student files. When silent, the message is
                ' skipped but the exception is still thrown.
                If Me.Data.Mode.StudentVersion.Value Then
                    If Not silent Then MsgBox(String.Format(Translator.Translate("The file you are trying to load is a Student Edition file.  You cannot load Student Edition files into this version of {0}."), My.Application.Info.Title), MsgBoxStyle.Critical, String.Format(Translator.Translate("{0} File Load"), My.Application.Info.Title))
                    Throw New Exception("Invalid product edition")
                End If
            End If

        End Sub

#End Region

#Region "DISPOSE"

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        Public Overridable Sub Dispose() Implements IDisposable.Dispose

            ' A second call does nothing.
            If Me._isDisposed Then Exit Sub

            Me._animationController.Dispose()

            Me._animationController.Dispose()
            Me._validator.Dispose()

            Me._runner.Dispose()
            Me._runner = Nothing

            Me._analysisSetManager = Nothing
            Me._demandSetCollection = Nothing
            Me._timeSegmentController = Nothing
            Me._animationController = Nothing
            Me._undoManager = Nothing
            Me._validator = Nothing
            Me._selectedItems = Nothing

            ' The data model is disposed after the managers are released, and the shared helper
            ' caches are cleared after that.
            Me.Data.Dispose()
            DataModelUtilities.UtilDataModelXPathHelper.InvalidateCache()
            DataModelUtilities.UtilDataModelExploring.ValidateCaches()

            Me._isDisposed = True

        End Sub

#End Region

#Region "Show Progress"

        Public Sub RestartTimer(ByVal str As String, ByVal watch As Stopwatch)

            ' Stop, Reset and Start leave the watch running from zero. The str argument is not
            ' used.
            watch.Stop()

            watch.Reset()

            watch.Start()

        End Sub

#End Region

#Region "Event Handlers From Data"

        Public Overridable Sub OnNodeChanged(ByVal node As IHierarchyNode, ByVal senderObject As Object)

        End Sub

        ''' <summary>An item of data has most likely changed somewhere
        ''' in this datafile as a result of user action.  Decide if it will affect running
        ''' outputs and act accordingly.</summary>
        ''' <remarks></remarks>
        Public Sub OnDataChanged(ByVal node As IHierarchyNode, ByVal senderObject As Object)

            Dim hard As Boolean = False

            If node.Schema.Name = "UnitOfCost" Then hard = True

            ' node.Parent is used unconditionally, so every changed node must have a parent.
            If node.Parent.Schema.Name = "Units" Or node.Parent.Schema.Name = "Sorting" Then hard = True
            If node.Parent.Schema.Name = "RegionalSettings" Then hard = True

            If node.Schema.Name = "MultipleCycling" Then hard = True

            ' Number of timesegments
            If node.Schema.Name = "NumberOfTimeSegments" Then hard = True

            ' If the name of an Analysis or Demand Sets has changed then we'll need a display refresh
            If node.Schema.Name = "Name" AndAlso node.Parent.Schema.Name = "AnalysisSet" Then hard = True
            If node.Schema.Name = "Name" AndAlso node.Parent.Schema.Name = "DemandSet" Then hard = True

            ' Advanced mode Change to Auto-Assign Streams
            If node.Schema.Name = "AutoAssignStreamsMode" Then hard = True

            If node.Schema.Name = "AdvancedMode" Then hard = True

            ' Or evaluates both sides, so the derived RequiresRefresh runs on every change even
            ' when a listed setting already forced a hard refresh.
            hard = hard Or Me.RequiresRefresh(node, senderObject)

            Me.RaiseRefresh(hard, senderObject)

        End Sub

#End Region

#Region "Refresh File Data"

        ''' <summary>Refreshes the whole data file and tells whoever cares before and after.</summary>
        ''' <param name="hard"></param>
        ''' <param name="activatedBy"></param>
        ''' <remarks></remarks>
        Public Sub RaiseRefresh(ByVal hard As Boolean, ByVal activatedBy As Object)

            ' Tell whoever cares that we're about to do stuff...
            RaiseEvent RefreshFileDataStart(hard, activatedBy)

            '' The BIG one
            Me.RefreshSystem(hard, activatedBy, True)

            Me.RaiseRefreshFileData(hard, activatedBy)

            ' Tell whoever cares that we've finished with the big stuff... cool things can be updated now
            RaiseEvent RefreshFileDataEnd(hard, activatedBy)

        End Sub

        ''' <summary>Does the main processing in making sure that all data is accessed correctly, etc...</summary>
        ''' <remarks></remarks>
        Public Sub RefreshSystem(ByVal hard As Boolean, ByVal activatedBy As Object, ByVal doRun As Boolean)

            Logger.LoggingSubSubHeader(String.Format("REFRESHING SYSTEM - HARD = {0}", CStr(hard)))

            ' A refresh started by the model runner marks the current analysis/demand pair's
            ' results as up to date. Both current sets must exist then, or ClearResultsDirtyFlag
            ' fails.
            If TypeOf activatedBy Is ModelRunner Then
                ' The basic rule here is Don't change the DataChanged value of ANY RESULT within the current analysis/demand set
                Me.ClearResultsDirtyFlag()
            End If

            ' Units are reset before the set managers and the updater run, so those steps see
            ' fresh unit state.
            Me.UnitManager.Reset()

            Me.ResultsSetManager.InitialiseSets(hard)
            Me.AnalysisSetManager.InitialiseSets(hard)
            Me.DemandSetManager.InitialiseSets(hard)

            ' The time segment manager is updated both before and after PreUpdate, so Update sees
            ' segment state that reflects the pre-updated file.
            Me._timeSegmentController.OnStateChanged(hard)

            RuleRegistry.DataFileUpdater.PreUpdate(Me, hard)

            Me.SelectedItems.PruneDeadItems(hard)

            Me._timeSegmentController.OnStateChanged(hard)
            RuleRegistry.DataFileUpdater.Update(Me, hard)

            Me.SelectedItems.RemoveDetachedItems(hard)

            ' Make sure sets are selected
            Me.AnalysisSetManager.InitialiseSets(hard)
            Me.DemandSetManager.InitialiseSets(hard)

            If Not Me.ValidationSuppressed Then

                Me.Validator.Revalidate(hard, activatedBy)

            End If

            ' A background run starts only when one was requested, doRun is True and the derived
            ' class allows it. RaiseRefresh always passes doRun as True.
            If Me.Runner.RunRequested And doRun Then
                If Me.ShouldAutoRunOnRefresh() Then
                    Me.Runner.RunInBackground()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Lets a derived class stop a requested run from starting during a refresh.
        ''' </summary>
        Protected Overridable Function ShouldAutoRunOnRefresh() As Boolean
            Return True
        End Function

        Public Sub RaiseRefreshFileData(ByVal hard As Boolean, ByVal activatedBy As Object)

            RaiseEvent RefreshFileData(hard, activatedBy)

            ' The status activity is ended after every handler has run. This method never starts
            ' one itself.
            AppState.StatusManager.ResetStatus()

        End Sub

#End Region

#Region "Save"

        Public Sub SaveAs(ByVal fileName As String, Optional ByVal hard As Boolean = False)

            Me.FileName.FileName = fileName

            Me.Save(hard)

        End Sub

        ' We need to ensure that the sets we create are always there, and only consist
        ' of what they need to, as only the currently selected set is stored
        ''' <summary>Tidies up all the datafile stuff before saving.</summary>
        ''' <remarks></remarks>
        Public Sub PrepareSetsForSave()

            ' With exactly one analysis set and one demand set, nothing is deleted. Otherwise
            ' results are trimmed before the analysis and demand sets they refer to.
            If Me.AnalysisSetManager.GetDataSets().Count() = 1 And Me.DemandSetManager.GetDataSets().Count() = 1 Then
                ' If there is only one demand set / analysis set pair then dont trim anything!
                Exit Sub
            End If

            Me._resultsSetManager.DeleteRedundantSets()

            Me.AnalysisSetManager.DeleteRedundantSets()
            Me.DemandSetManager.DeleteRedundantSets()

        End Sub

        ''' <summary>Does various things and saves the file to disk (actually its saving to a stream and simply writing that to disk).</summary>
        ''' <param name="hard">Should it do some heavy duty error checking as well, default = false.</param>
        ''' <remarks></remarks>
        Public Sub Save(Optional ByVal hard As Boolean = False)

            ' Demo mode throws before any set is trimmed or any attribute is stamped.
            If AppHost.ElvitroApplication.Demo Then Throw New Exception("Cannot Save in Demo Mode")

            Me.PrepareSetsForSave()

            Me.UpdatesEnabled = False

            ' The current build's student flag is written into every saved file. A non-student
            ' build's CheckEdition then rejects files saved by a student build.
            Me.Data.Mode.StudentVersion.Value = AppHost.ElvitroApplication.Student

            Me.Data.AttVersionLastSavedFrom.Value = AppHost.ElvitroApplication.Version.VersionText()

            ' Reinstate save events
            Me.UpdatesEnabled = True

            ' The save is logged before the write. On a general failure the catch calls
            ' TrimEventLog(1).
            EventLogHelper.LogEventOnly(Me, Translator.Translate("File Saved"), Me.FileName.FileName, EventLogging.EnumEventType.Save)

            Dim memstream As MemoryStream = Nothing

            Try
                Windows.Forms.Application.UseWaitCursor = True

                memstream = DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(Me.Data)

                WriteFile(Me.FileName.FileName, memstream)
                ' The dirty flag is cleared only once WriteFile has returned without an exception.
                Me._dirty = False

            Catch emem As OutOfMemoryException

                If Me._retryingSave Then
                    MsgBox(String.Format(Translator.Translate("Sorry, it is not possible to save this file at the moment. If the junction diagram is open, please close it and try again.")), MsgBoxStyle.Critical)
                    ' Exit Sub still runs the Finally block, which clears the retry flag, the busy
                    ' state and the wait cursor.
                    Exit Sub
                End If

                If MessageBox.Show(String.Format(Translator.Translate("The file is too large to be saved in its current state.  Would you like to try saving a smaller version of the file with results stripped out? This may take a few moments.")), "Save", MessageBoxButtons.OKCancel, MessageBoxIcon.Error) = System.Windows.Forms.DialogResult.OK Then
                    ' The failed stream and a forced collection free memory before the demand sets
                    ' are refreshed and the save is repeated.
                    If Not memstream Is Nothing Then
                        memstream.Close()
                        memstream.Dispose()
                    End If
                    GC.Collect()
                    AppState.IsBusy = True
                    Me.RefreshAllDemandSets()
                    ' This flag is read by the nested Save below. A second out-of-memory failure
                    ' during the retry shows the "not possible" message instead of offering the
                    ' retry again, so the recursion stops at one level.
                    Me._retryingSave = True
                    ' The nested Save clears the dirty flag only once the file has been written.
                    Me._dirty = True

                    Me.Save(hard)
                    If Not Me._dirty Then MsgBox(Translator.Translate("File saved.  If the file is subsequently loaded, you will need to regenerate results."), MsgBoxStyle.Information)
                End If

            Catch ex As Exception
                Me.EventLogManager.TrimEventLog(1)
                If AppState.ShowWarnings Then
                    ' With warnings shown, the wrapped exception leaves Save after the Finally
                    ' runs, so DirtyStatusChanged is not raised. Otherwise the user gets a
                    ' message, Save continues, and the event is raised although nothing was
                    ' written.
                    Throw New Exception(String.Format(Translator.Translate("File not saved: {0}"), ex.Message))
                Else
                    MsgBox(String.Format(Translator.Translate("File not saved.{0}{1}"), vbCrLf & vbCrLf, ex.Message), MsgBoxStyle.Critical)
                End If

            Finally
                Me._retryingSave = False
                AppState.IsBusy = False
                If Not memstream Is Nothing Then
                    memstream.Close()
                    memstream.Dispose()
                End If
                GC.Collect()
                Windows.Forms.Application.UseWaitCursor = False
            End Try

            RaiseEvent DirtyStatusChanged()

        End Sub

        Public Sub RefreshAllDemandSets()

            For Each demand As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(Me.Data.DemandSets.DemandSet, Nothing)
                ' Each demand set is selected in turn and refreshed softly, so the last one in the
                ' list stays selected afterwards.
                Me.DemandSetManager.SelectDemandSet(demand, False, False)
                Me.RaiseRefresh(False, Me)
            Next

        End Sub

#End Region

#Region "Dirty Status"

        Public Sub SetDirty()
            ' DirtyStatusChanged is raised only on the change from clean to dirty, not on every
            ' edit.
            If Not Me._dirty Then
                Me._dirty = True
                RaiseEvent DirtyStatusChanged()
            End If
        End Sub

        ''' <summary>
        ''' Any undo store, undo or redo marks the file dirty, including an undo back to the saved
        ''' state.
        ''' </summary>
        Private Sub OnUndoStackChanged() Handles _undoManager.EventUndoStackStore, _undoManager.EventUndoStackRedo, _undoManager.EventUndoStackUndo
            Me.SetDirty()
        End Sub

#End Region

#Region "Results up to date"

        Public Overridable ReadOnly Property ResultsUptoDate(ByVal analysisSetIndex As Integer, ByVal demandSetIndex As Integer) As Boolean
            Get

                ' The first result set matching both indices is used. A missing pair throws rather
                ' than counting as out of date.
                Dim resultSet As IFrameworkResultSet = Me.Data.ResultSets.ResultSet.Where(Function(x) (x.AnalysisSetIndex.Value = analysisSetIndex And x.DemandSetIndex.Value = demandSetIndex)).Select(Function(x) x).FirstOrDefault
                If resultSet Is Nothing Then Throw New Exception("Missing Result Set")
                Return Not resultSet.DataChanged.Value

            End Get
        End Property

        Public Overridable ReadOnly Property ResultsUptoDate() As Boolean

            Get

                ' Without a current analysis or demand set this returns False instead of throwing.
                ' A missing result set still throws.
                If Me.AnalysisSetManager.CurrentDataSet Is Nothing Then Return False
                If Me.DemandSetManager.CurrentDataSet Is Nothing Then Return False
                Dim analysisSetIndex As Integer = Me.AnalysisSetManager.CurrentDataSet.Index.Value
                Dim demandSetIndex As Integer = Me.DemandSetManager.CurrentDataSet.Index.Value
                Dim resultSet As IFrameworkResultSet = Me.Data.ResultSets.ResultSet.Where(Function(x) (x.AnalysisSetIndex.Value = analysisSetIndex And x.DemandSetIndex.Value = demandSetIndex)).Select(Function(x) x).FirstOrDefault
                If resultSet Is Nothing Then Throw New Exception("Missing Result Set")
                Return Not resultSet.DataChanged.Value

            End Get

        End Property

        ''' <summary>Marks the results of the current analysis / demand set pair as up to date.</summary>
        ''' <remarks></remarks>
        Public Overridable Sub ClearResultsDirtyFlag()

            ' Both current sets must be non-null here.
            Dim analysisSetIndex As Integer = Me.AnalysisSetManager.CurrentDataSet.Index.Value
            Dim demandSetIndex As Integer = Me.DemandSetManager.CurrentDataSet.Index.Value
            Dim resultSet As IFrameworkResultSet = Me.Data.ResultSets.ResultSet.Where(Function(x) (x.AnalysisSetIndex.Value = analysisSetIndex And x.DemandSetIndex.Value = demandSetIndex)).Select(Function(x) x).FirstOrDefault
            If resultSet Is Nothing Then Throw New Exception("Missing Result Set")
            resultSet.DataChanged.Value = False

        End Sub

#End Region

#Region "File stuff"

        Public Shared Sub WriteFile(ByVal filename As String, ByVal memoryStream As IO.MemoryStream)

            ' Output is always compressed; OpenFileStream accepts both compressed and plain files.
            FileIo.StreamToFile(FileIo.CompressStream(FileIo.CopyToMemoryStream(memoryStream)), filename)

        End Sub

        Public Shared Function OpenFileStream(ByVal filepath As String) As IO.Stream

            ' The file is copied into memory first so the same bytes can be read a second time if
            ' decompression fails.
            Dim uncompressedStream As IO.Stream = FileIo.CopyToMemoryStream(FileIo.FileToStream(filepath))

            Try
                Return FileIo.UncompressStream(uncompressedStream)
            Catch
                ' its not compressed presumably
            End Try

            ' Decompression can fail after reading part of the buffer, so the stream is rewound
            ' before being returned as plain XML. Files written compressed and files saved as
            ' plain XML both load through this method.
            uncompressedStream.Position = 0

            Return uncompressedStream

        End Function

#End Region

#Region "Activate"

        Public Sub RaiseActivateChanged(ByVal active As Boolean)
            RaiseEvent ActivateChanged(active)
        End Sub

#End Region

#Region "Code supplied for derived classes"

        Protected Overridable Sub InitialiseDefaults()

            ' Do basic Tasks
            Me.RaiseRefresh(True, Nothing)

        End Sub

        Public Overridable Sub OnCreated()

        End Sub

        Public Overridable Function AllowsSaving() As Boolean
            Return True
        End Function

        Public Overridable Function IsSettingHidden(ByVal item As IDataItem) As Boolean
            Return False
        End Function

        Public Overridable Sub OnNodeAdded(ByVal node As IHierarchyNode)

        End Sub

        Public Overridable Function AllowsHardRefresh(ByVal hard As Boolean) As Boolean
            Return False
        End Function

#End Region

    End Class

End Namespace
