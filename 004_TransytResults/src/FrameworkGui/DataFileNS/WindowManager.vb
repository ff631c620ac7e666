' Tracks the MDI child forms that belong to one data file and runs file-wide window operations
' over them: finding, closing, restoring, cascading, tiling, hiding for diagnostics, and saving or
' loading named layouts as XML. Forms join and leave the list through AddWindow and RemoveWindow,
' which raise WindowAdded and WindowRemoved. The list order sets the cascade and tile positions
' and the layout indices. The constructor scans every loaded assembly once for frmTemplateMDIChild
' subclasses and maps each layout form name to its type. LoadLayout uses that map to recreate
' windows from saved class names. Docking state is held on the main form's docking panel, not
' here.
Imports App.Base
Imports App.Managers
Imports App.Utilities
Imports Framework.DataFileNS
Imports PadlockControls
Imports FrameworkGui.Forms

Namespace FrameworkGui.DataFileNS

    ''' <summary>
    ''' Handles state of MDI child forms within a specific DataFile.  Created one per open file.
    ''' </summary>
    Public Class WindowManager

        Public Delegate Sub WindowAddedHandler(form As Forms.frmTemplateMDIChild)
        Public Delegate Sub WindowRemovedHandler(form As Forms.frmTemplateMDIChild)

        Public Event WindowAdded As WindowAddedHandler
        Public Event WindowRemoved As WindowRemovedHandler

        Private _dataFile As DataFile


        ''' <summary>
        ''' Child forms of this file in insertion order; only AddWindow and RemoveWindow change it.
        ''' </summary>
        Dim _windows As New List(Of Forms.frmTemplateMDIChild)
        ''' <summary>
        ''' Docked-panel state captured by SuspendDocking and consumed by ResumeDocking; it is
        ''' Nothing until SuspendDocking runs.
        ''' </summary>
        Dim preDiagnocticsSnapshot As List(Of MdiLayout.DockPanel.DockedPanelInfo) = Nothing

        Public ReadOnly Property windows As ICollection(Of Forms.frmTemplateMDIChild)
            Get
                ' Returns the live list itself, so callers see later additions and removals.
                Return _windows
            End Get
        End Property

        ' All form classes that inherit from frmTemplateMDIChild, looked up by their form string name
        Dim formTypeLookupTable As Dictionary(Of String, Type)

        Public Sub New(dataFileIn As DataFile)
            _dataFile = dataFileIn

            ' Find all classes that derive from frmTemplateMDIChild.
            ' Do the search upfront so that it is only done once.  Cheaper to lookup then search each time.
            formTypeLookupTable = New Dictionary(Of String, Type)

            ' The catch replaces any exception for a class, including the duplicate-name one
            ' thrown just below, with the missing-from-lookup-table message, so construction fails
            ' on the first form class that cannot be added.
            For Each classType As Type In _
                    FindAllDerivedTypes(GetType(Forms.frmTemplateMDIChild))
                Try
                    Dim name As String = UtilityRegistry.UtilWindowLayout.GetFormName(classType)
                    If formTypeLookupTable.ContainsKey(name) Then
                        Throw New Exception(String.Format("Duplicate Window Layout Form Name '{0}'", name))
                    End If
                    formTypeLookupTable.Add(name, classType)
                Catch
                    Throw New Exception(String.Format("Form class {0} is missing from the global lookup table!", classType.FullName))
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Matches with IsSubclassOf, so descendants at any depth are found but the base type
        ''' itself is not. Assemblies whose GetTypes call throws are skipped silently, so their
        ''' forms never reach the lookup table.
        ''' </summary>
        Private Function FindAllDerivedTypes(type As Type) As IEnumerable(Of Type)
            Dim result As List(Of Type) = New List(Of Type)

            Dim asses As Reflection.Assembly() = System.AppDomain.CurrentDomain.GetAssemblies

            For Each a As Reflection.Assembly In asses

                Try
                    result.AddRange(From x In a.GetTypes() Where x.IsSubclassOf(type) Select x)
                Catch
                End Try
            Next

            Return result
        End Function

        Public Sub CloseAllWindows()

            ' Loops over a snapshot so that any removal from _windows while a window closes does
            ' not break the enumeration.
            For Each window As Forms.frmTemplateMDIChild In New List(Of Forms.frmTemplateMDIChild)(windows)
                window.Close()
            Next

        End Sub

        ''' <summary>
        ''' Matches the exact runtime type only, so a subclass of the requested type is not found;
        ''' returns the first match in insertion order, or Nothing.
        ''' </summary>
        Public Function FindWindow(type As Type) As Forms.frmTemplateMDIChild
            For Each window As Forms.frmTemplateMDIChild In windows
                If window.GetType.Equals(type) Then Return window
            Next
            Return Nothing
        End Function

        Public Function FindWindows(type As Type) As List(Of Forms.frmTemplateMDIChild)
            Dim result As New List(Of Forms.frmTemplateMDIChild)

            For Each window As Forms.frmTemplateMDIChild In windows
                If window.GetType.Equals(type) Then result.Add(window)
            Next
            Return result
        End Function


        ''' <summary>
        ''' Reuses and focuses the first unlocked data grid in list order. Locked grids are skipped,
        ''' and if none is unlocked a new grid is loaded for this file.
        ''' </summary>
        Public Function FocusOrCreateDataGrid() As Forms.DataGrid.frmDataGrid
            For Each window As Forms.frmTemplateMDIChild In windows
                If window.GetType.Equals(GetType(Forms.DataGrid.frmDataGrid)) Then
                    Dim gridForm As Forms.DataGrid.frmDataGrid = window
                    If gridForm.padlock.State = PadlockMultiStateControl.LockState.Unlocked Then
                        gridForm.Focus()
                        Return gridForm
                    End If
                End If
            Next
            Return Forms.frmTemplateMDIChild.LoadForm(_dataFile, GetType(Forms.DataGrid.frmDataGrid), True, True, True)
        End Function

        ''' <summary>
        ''' Uses the same reuse rule as FocusOrCreateDataGrid for the data editor, but the chosen or
        ''' new editor is always focused, and makeExclusive then sets its padlock to OnInstance.
        ''' </summary>
        Public Function GetDataEditor(Optional makeExclusive As Boolean = False) As frmDataEditor
            Dim dataEditor As frmDataEditor = Nothing

            For Each window As Forms.frmTemplateMDIChild In windows
                If window.GetType.Equals(GetType(frmDataEditor)) Then

                    ' Must be the one instance
                    Dim webEditor As frmDataEditor = CType(window, frmDataEditor)
                    If webEditor.padlock.State = PadlockMultiStateControl.LockState.Unlocked Then
                        dataEditor = webEditor
                        Exit For
                    End If
                End If
            Next

            If dataEditor Is Nothing Then dataEditor = Forms.frmTemplateMDIChild.LoadForm(_dataFile, GetType(frmDataEditor), True, True, True)
            dataEditor.Focus()
            If makeExclusive Then
                dataEditor.padlock.State = PadlockMultiStateControl.LockState.OnInstance    ' Make web editor be the only instance that can exist
            End If
            Return dataEditor
        End Function

#Region "OnDiagnostics"
        ''' <summary>
        ''' Records the docked layout before removing all docking and hiding every window.
        ''' ResumeDocking reattaches exactly this snapshot, so the two calls must come in this
        ''' order.
        ''' </summary>
        Public Sub SuspendDocking()
            preDiagnocticsSnapshot = AppManagers.MainForm.DockingPanel.GetDockedWindows()

            AppManagers.MainForm.DockingPanel.RemoveAllDocked()

            For Each window As Forms.frmTemplateMDIChild In windows
                window.HideWindow()
            Next

        End Sub

        Public Sub ResumeDocking()
            AppManagers.MainForm.DockingPanel.AttachAsDocked(preDiagnocticsSnapshot)

            For Each window As Forms.frmTemplateMDIChild In windows
                window.ShowWindow()
            Next
        End Sub
#End Region


#Region "Region add/remove windows from this data file"

        Public Sub AddWindow(frmTemplateMDIChild As Forms.frmTemplateMDIChild)
            ' Appending fixes the window's place in cascade and tile order and its index in
            ' BuildLayout.
            _windows.Add(frmTemplateMDIChild)
            RaiseEvent WindowAdded(frmTemplateMDIChild)
        End Sub

        Public Sub RemoveWindow(frmTemplateMDIChild As Forms.frmTemplateMDIChild)
            windows.Contains(frmTemplateMDIChild)
            _windows.Remove(frmTemplateMDIChild)
            RaiseEvent WindowRemoved(frmTemplateMDIChild)
        End Sub

#End Region


#Region "Region commands to CASCADE/TIL/ALIGN LEFT/ALIGN RIGHT"

        ''' <summary>
        ''' Undocks everything, then cascades within the MDI client size reduced by 4 pixels each
        ''' way; TileHorizontally and TileVertically follow the same pattern.
        ''' </summary>
        Public Sub CascadeWindows()
            AppManagers.MainForm.DockingPanel.RemoveAllDocked()
            CascadeWindowsAt(AppManagers.MainForm.DockingPanel.MDIClient.Width - 4, AppManagers.MainForm.DockingPanel.MDIClient.Height - 4)
        End Sub


        Public Sub CascadeWindowsAt(width As Integer, height As Integer)

            If windows.Count = 0 Then Exit Sub


            Dim XOffset As Integer = 10, YOffset As Integer = 10   'Initial left and top
            Dim XRand As Integer = 30, YRand As Integer = 30       'Randomness and intervals
            Dim intOffset As Integer = 0

            For Each window As Forms.frmTemplateMDIChild In _windows
                If Not window.Visible Then window.ShowWindow()

                window.BringToFront()

                ' Each window steps 30 pixels right and down from (10, 10): the third window,
                ' intOffset 2, lands at (70, 70). Hidden windows are shown and each is raised in
                ' turn, so the last one in the list ends up on top.
                window.Left = XOffset + intOffset * XRand
                window.Top = YOffset + intOffset * YRand
                intOffset += 1
            Next

        End Sub

        Public Sub TileHorizontally()
            AppManagers.MainForm.DockingPanel.RemoveAllDocked()
            TileHorizontallyAt(AppManagers.MainForm.DockingPanel.MDIClient.Width - 4, AppManagers.MainForm.DockingPanel.MDIClient.Height - 4)
        End Sub

        Private Sub TileHorizontallyAt(width As Integer, height As Integer)
            ' Don't try to divide by zero!
            If windows.Count = 0 Then Exit Sub

            ' Correct positions and dimensions of each open child window
            Dim newWidth As Integer = width
            ' The / operator gives a Double that is rounded on assignment; for example, height 600
            ' with 4 windows gives 150, so window n is placed at top n × 150 across the full
            ' width.
            Dim newHeight As Integer = height / windows.Count
            Dim intOffset As Integer = 0

            For Each window As Forms.frmTemplateMDIChild In _windows
                If Not window.Visible Then window.ShowWindow()

                window.Left = 0
                window.Top = intOffset * newHeight

                ' Only sizable forms are resized; fixed-border forms are still moved to their slot
                ' but keep their own size.
                If window.FormBorderStyle = FormBorderStyle.Sizable Or window.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                    window.Width = newWidth
                    window.Height = newHeight
                End If

                intOffset += 1
            Next

        End Sub

        Public Sub TileVertically()
            AppManagers.MainForm.DockingPanel.RemoveAllDocked()
            TileVerticallyAt(AppManagers.MainForm.DockingPanel.MDIClient.Width - 4, AppManagers.MainForm.DockingPanel.MDIClient.Height - 4)
        End Sub

        Private Sub TileVerticallyAt(width As Integer, height As Integer)
            ' Don't try to divide by zero!
            If windows.Count = 0 Then Exit Sub


            ' Correct positions and dimensions of each open child window
            Dim newWidth As Integer = width / windows.Count
            Dim newHeight As Integer = height
            Dim intOffset As Integer = 0

            For Each window As Forms.frmTemplateMDIChild In _windows
            Next

            For Each window As Forms.frmTemplateMDIChild In _windows
                If Not window.Visible Then window.ShowWindow()

                ' Window n starts at left n × newWidth; for example, width 900 with 3 windows
                ' places them at 0, 300 and 600, each at full height.
                window.Left = intOffset * newWidth
                window.Top = 0

                If window.FormBorderStyle = FormBorderStyle.Sizable Or window.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                    window.Width = newWidth
                    window.Height = newHeight
                End If

                intOffset += 1
            Next

        End Sub

#End Region

#Region "Region maximize/restore window(s)"
        Public Sub CloseWindows()
            CloseWindowsOfType(Nothing)
        End Sub

        ''' <summary>
        ''' A Nothing type selects every window; otherwise only exact runtime-type matches are
        ''' selected. The targets are gathered first, so closing a window cannot disturb the loop
        ''' over _windows.
        ''' </summary>
        Public Sub CloseWindowsOfType(windowClass As Type)

            Dim toList As New List(Of Forms.frmTemplateMDIChild)
            If windowClass Is Nothing Then
                toList.AddRange(_windows)
            Else
                For Each window As Forms.frmTemplateMDIChild In windows
                    If window.GetType.Equals(windowClass) Then
                        toList.Add(window)
                    End If
                Next
            End If


            For Each frmTemplateMDIChild In toList
                frmTemplateMDIChild.Close()
            Next
        End Sub

        ''' <summary>
        ''' Uses the same selection as CloseWindowsOfType and returns each selected window from a
        ''' minimized or maximized state to normal.
        ''' </summary>
        Public Sub RestoreWindowsOfType(windowClass As Type)
            Dim toList As New List(Of Forms.frmTemplateMDIChild)
            If windowClass Is Nothing Then
                toList.AddRange(_windows)
            Else
                For Each window As Forms.frmTemplateMDIChild In windows
                    If window.GetType.Equals(windowClass) Then
                        toList.Add(window)
                    End If
                Next
            End If


            For Each frmTemplateMDIChild In toList
                frmTemplateMDIChild.WindowState = FormWindowState.Normal
            Next
        End Sub
#End Region

#Region "Region writing out window layouts in the data file"


        Public Sub LoadLayout(dataFile As DataFile, defn As Xml.XmlNode)
            ' Closes the current windows through a copy before rebuilding, so the layout replaces
            ' what is open rather than adding to it.
            Dim currentWindowList As New List(Of Forms.frmTemplateMDIChild)(_windows)
            For Each window As Forms.frmTemplateMDIChild In currentWindowList
                window.Close()
            Next
            Dim openedWindows As New TwoWayMap(Of Integer, Forms.frmTemplateMDIChild)
            Dim allWindowsParsed As Boolean = True


            ' Each Window node carries an Index attribute, a Class form name and a Data node that
            ' goes to RestorePosition. The index links the window to its entries in the Docking
            ' node.
            Dim windowNodes As Xml.XmlNodeList = defn.SelectNodes("Windows/Window")
            For Each windowNode As Xml.XmlNode In windowNodes
                Dim windowIndex As Integer = CInt(windowNode.Attributes("Index").InnerText)
                Dim windowClass As String = windowNode.SelectSingleNode("Class").InnerText
                Dim windowDataNode As Xml.XmlNode = windowNode.SelectSingleNode("Data")

                If Not formTypeLookupTable.ContainsKey(windowClass) Then
                    ' An unknown class name skips that window but marks the layout as incomplete.
                    ' Docking is then not restored at all, because its entries could refer to
                    ' indices that have no window.
                    allWindowsParsed = False
                Else
                    Dim windowType As Type = formTypeLookupTable.Item(windowClass)
                    Dim child As Forms.frmTemplateMDIChild = Forms.frmTemplateMDIChild.LoadForm(dataFile, windowType, True, False, True)

                    child.RestorePosition(windowDataNode)
                    child.ShowWindow()

                    openedWindows.Add(windowIndex, child)
                End If
            Next

            If allWindowsParsed Then

                Dim dockingNode As Xml.XmlNode = defn.SelectSingleNode("Docking")
                If dockingNode IsNot Nothing Then
                    AppManagers.MainForm.DockingPanel.RestoreDocking(dockingNode, openedWindows)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Generates a node that describes the windows in this data file
        ''' </summary>
        Public Function BuildLayout(nameIn As String) As Xml.XmlNode
            Dim doc As New Xml.XmlDocument
            Dim innerXML As String = "<Name></Name>" + _
                                "<Default>false</Default>" + _
                                "<Windows></Windows>" + _
                                "<Docking></Docking>"

            ' Creates the skeleton Layout element with an empty Name, Default set to false, and
            ' empty Windows and Docking children.
            doc.LoadXml("<" & "Layout" & ">" + innerXML + "</" & "Layout" & ">")

            Dim layout As Xml.XmlNode = doc.SelectSingleNode("Layout")
            Dim nameNode As Xml.XmlNode = layout.SelectSingleNode("Name")
            Dim windowsNode As Xml.XmlNode = layout.SelectSingleNode("Windows")
            Dim defaultNode As Xml.XmlNode = layout.SelectSingleNode("Default")
            ' InnerText escapes the name, so any characters in nameIn are stored as text rather
            ' than parsed as markup.
            nameNode.InnerText = nameIn
            defaultNode.InnerText = "false"

            Dim indexToWindowDictionary As New TwoWayMap(Of Integer, Forms.frmTemplateMDIChild)
            Dim windowIndex As Integer = 0

            ' Windows whose ShouldAllowInWindowLayouts is false are left out and use no index, so
            ' indices stay contiguous: of three windows where the middle one is excluded, the
            ' others get 0 and 1.
            For Each window As Forms.frmTemplateMDIChild In _windows
                If window.ShouldAllowInWindowLayouts Then
                    ' Appending to InnerXml reparses the Windows content, so the new node is found
                    ' again by its Index attribute before it is filled.
                    windowsNode.InnerXml += String.Format("<Window Index='{0}'><Class></Class><Data></Data></Window>", windowIndex)
                    Dim windowNode As Xml.XmlNode = windowsNode.SelectSingleNode("Window[@Index='" & windowIndex & "']")
                    Dim classNode As Xml.XmlNode = windowNode.SelectSingleNode("Class")
                    Dim dataNode As Xml.XmlNode = windowNode.SelectSingleNode("Data")
                    classNode.InnerText = UtilityRegistry.UtilWindowLayout.GetFormName(window.GetType)
                    window.SavePosition(dataNode)

                    indexToWindowDictionary.Add(windowIndex, window)
                    windowIndex += 1
                End If
            Next

            Dim dockingNode As Xml.XmlNode = layout.SelectSingleNode("Docking")
            ' The docking panel writes its state with the same index-to-window map, which lets
            ' LoadLayout match docking entries back to the recreated windows.
            AppManagers.MainForm.DockingPanel.MakeDocking(dockingNode, indexToWindowDictionary)

            Return layout
        End Function

#End Region

    End Class

End Namespace
