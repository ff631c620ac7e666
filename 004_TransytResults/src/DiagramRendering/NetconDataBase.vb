Imports App.Interaction
Imports App.Modes
Imports App.Netcon
Imports DiagramNodes
Imports Flythrough
Imports FrameworkNetcon.Netcon.ViewDataNS
Imports InteractionEvents
Imports Spatial

Namespace DiagramRendering
''' <summary>
''' The data and view state of one diagram window: its data file and diagram data, the OpenGL view
''' and camera, the owner form, the selection, the modes and tools, the octree of pick shapes, the
''' shared templates and the world of view objects. The render lists tell the OpenGL view what to
''' draw (GetRenderWorld, in a flat and a 3D pass) and which tools get the pointer and keys
''' (GetRenderSpecial).
''' </summary>
Public MustInherit Class NetconDataBase

    Private _dataFile As Framework.DataFileNS.DataFile
    Private _diagramData As DiagramContext
    Private _ownerForm As FrmNetcon
    Private _octree As SpatialTree
    Private _openGLView As ViewGL
    Private _contextMenu As ContextMenuTool
    Private _netconModes As ModeManager
    Private _selectionManager As SelectionController
    Private _camera2D As FlythroughCamera
    Private _camera3D As PerspectiveCamera
    Private _camera As CameraControllerBase
    Private _hoverModeTT As TooltipTool
    Private _selectionMode As DiagramSelectionMode
    Private _backdropSelectionMode As BackdropSelectionMode
    Private _rectSelectionTool As RectSelectionTool
    Private _rectZoomTool As RectZoomTool
    Private _templates As BendArrowRenderer
    Private _viewWorld As WorldOverlay
    Private ReadOnly _elements As New List(Of DiagramElement)

    ''' <summary>
    ''' pickOrder ranks the view object types for picking: where two items are hit at the same
    ''' distance, the type listed first wins.
    ''' </summary>
    Protected Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal diagramDataIn As DiagramContext, ByVal ownerFormIn As FrmNetcon, ByVal openGLControlIn As OpenGLControl, ByVal pickOrder As List(Of Type))
        _dataFile = dataFileIn
        _diagramData = diagramDataIn
        _ownerForm = ownerFormIn
        _octree = New SpatialTree(pickOrder)
        _openGLView = New ViewGL(Me, openGLControlIn)

        ' The modes look their buttons up on the owner form and in the default context menu, so
        ' the menu tool comes before them.
        _contextMenu = New ContextMenuTool(Me)
        _netconModes = New ModeManager(Me)
        _selectionManager = New SelectionController(Me)

        _camera2D = New FlythroughCamera(Me)
        _camera3D = New PerspectiveCamera(Me)
        _camera = _camera2D

        _hoverModeTT = New TooltipTool(Me)
        _backdropSelectionMode = New BackdropSelectionMode(Me)
        _rectSelectionTool = New RectSelectionTool(Me)
        _rectZoomTool = New RectZoomTool(Me)
        _selectionMode = New DiagramSelectionMode(Me)

        _templates = CreateTemplates()

        AddHandler _diagramData.DiagramDataChanged, AddressOf OnDiagramDataChanged
    End Sub

#Region "Properties"

    Public ReadOnly Property DataFile As Framework.DataFileNS.DataFile
        Get
            Return _dataFile
        End Get
    End Property

    Public ReadOnly Property DiagramDataInternal As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property

    Public ReadOnly Property OwnerForm As FrmNetcon
        Get
            Return _ownerForm
        End Get
    End Property

    Public ReadOnly Property OpenGLView As ViewGL
        Get
            Return _openGLView
        End Get
    End Property

    ''' <summary>
    ''' The camera in use: the top-down camera, or the perspective camera while Is3D is set.
    ''' </summary>
    Public ReadOnly Property Camera As CameraControllerBase
        Get
            Return _camera
        End Get
    End Property

    Public ReadOnly Property Octree As SpatialTree
        Get
            Return _octree
        End Get
    End Property

    Public ReadOnly Property NetconModes As ModeManager
        Get
            Return _netconModes
        End Get
    End Property

    Public ReadOnly Property SelectionManager As SelectionController
        Get
            Return _selectionManager
        End Get
    End Property

    Public ReadOnly Property ContextMenu As ContextMenuTool
        Get
            Return _contextMenu
        End Get
    End Property

    Public ReadOnly Property HoverModeTT As TooltipTool
        Get
            Return _hoverModeTT
        End Get
    End Property

    Public ReadOnly Property SelectionMode As DiagramSelectionMode
        Get
            Return _selectionMode
        End Get
    End Property

    Public ReadOnly Property Templates As BendArrowRenderer
        Get
            Return _templates
        End Get
    End Property

    ''' <summary>
    ''' Built from the diagram data on first use, and again after the diagram's sheet is replaced.
    ''' </summary>
    Public ReadOnly Property ViewWorld As WorldOverlay
        Get
            If _viewWorld Is Nothing AndAlso _diagramData IsNot Nothing Then
                _viewWorld = CreateViewWorld(_diagramData)
            End If
            Return _viewWorld
        End Get
    End Property

    Public MustOverride ReadOnly Property GraphicsOptions As ViewSettings

    ''' <summary>
    ''' Drawn every frame, once with lighting off (Activate) and once with it on (Deactivate).
    ''' </summary>
    Public Overridable ReadOnly Property GetRenderWorld As List(Of InteractionBase)
        Get
            Dim list As New List(Of InteractionBase)
            If ViewWorld IsNot Nothing Then
                list.Add(ViewWorld)
            End If
            Return list
        End Get
    End Property

    ''' <summary>
    ''' The tools: each gets every pointer and key event in this order, and draws on top of the
    ''' diagram.
    ''' </summary>
    Public Overridable ReadOnly Property GetRenderSpecial As List(Of InteractionBase)
        Get
            Return New List(Of InteractionBase) From {_camera, _selectionMode, _backdropSelectionMode, _rectSelectionTool, _rectZoomTool, _contextMenu}
        End Get
    End Property

#End Region

#Region "Diagram"

    Public MustOverride Function CreateTemplates() As BendArrowRenderer

    Public MustOverride Function CreateViewWorld(ByVal diagramDataIn As DiagramContext) As WorldOverlay

    ''' <summary>
    ''' The model object a view item stands for, or Nothing.
    ''' </summary>
    Public MustOverride Function FindXDataNodeItem(ByVal item As DiagramElement) As IModelObject

    ''' <summary>
    ''' The object a selection of modelObject stands for; by default the object itself.
    ''' </summary>
    Public Overridable Function ResolveSelectionTarget(ByVal modelObject As IModelObject) As IModelObject
        Return modelObject
    End Function

    ''' <summary>
    ''' The lines of the key drawn over the diagram.
    ''' </summary>
    Public Overridable Function BuildKeyItems() As List(Of KeyItem)
        Return New List(Of KeyItem)
    End Function

    ''' <summary>
    ''' The view items that stand for modelObject. Items whose parent stands for the same object
    ''' (their bends, segments and corner points) are left out.
    ''' </summary>
    Public Function FindViewElements(ByVal modelObject As IModelObject) As List(Of DiagramElement)
        Dim found As New List(Of DiagramElement)
        If modelObject Is Nothing Then
            Return found
        End If
        ' Make sure the world, and so every view item, exists.
        Dim world As WorldOverlay = ViewWorld
        For Each element As DiagramElement In _elements.ToList()
            If element.Disposed Then
                Continue For
            End If
            If FindXDataNodeItem(element) Is modelObject Then
                If element.Parent Is Nothing OrElse FindXDataNodeItem(element.Parent) IsNot modelObject Then
                    found.Add(element)
                End If
            End If
        Next
        Return found
    End Function

    Friend Sub RegisterElement(ByVal element As DiagramElement)
        _elements.Add(element)
    End Sub

    Friend Sub UnregisterElement(ByVal element As DiagramElement)
        _elements.Remove(element)
    End Sub

    ''' <summary>
    ''' Called when the diagram data changed; createSystem is set when the diagram's sheet was
    ''' replaced and the view items have been built again.
    ''' </summary>
    Public Overridable Sub OnDataReloaded(ByVal createSystem As Boolean, ByVal objData As Object)
    End Sub

    ''' <summary>
    ''' Builds the view items again from the diagram data and redraws.
    ''' </summary>
    Public Sub RebuildViewWorld()
        _selectionManager.ClearSelection()
        If _viewWorld IsNot Nothing Then
            _viewWorld.Dispose()
            _viewWorld = Nothing
        End If
    End Sub

    Private Sub OnDiagramDataChanged(ByVal hard As Boolean, ByVal sender As Object)
        If hard Then
            RebuildViewWorld()
        End If
        OnDataReloaded(hard, sender)
        If _openGLView IsNot Nothing AndAlso _openGLView.OpenGLSurface IsNot Nothing Then
            _openGLView.RefreshSurface()
        End If
    End Sub

#End Region

#Region "Camera"

    ''' <summary>
    ''' Makes the perspective camera current when is3D is set, and the top-down camera otherwise.
    ''' The camera taken over starts from the position and look direction set on the camera it
    ''' replaces (a saved view loaded onto the current camera sets them there before its flag), and
    ''' carries the requested flag.
    ''' </summary>
    Public Sub SetCameraView(ByVal is3D As Boolean)
        Dim wanted As CameraControllerBase
        If is3D Then
            wanted = _camera3D
        Else
            wanted = _camera2D
        End If
        If wanted IsNot _camera Then
            wanted.Position = New Framework.GenericClasses.Geometry.Vector3D(_camera.Position)
            wanted.LookAt = New Framework.GenericClasses.Geometry.Vector3D(_camera.LookAt)
        End If
        _camera = wanted
        _camera.Is3D = is3D
    End Sub

#End Region

    ''' <summary>
    ''' Releases the view items, tools and cameras. The view must not be used afterwards.
    ''' </summary>
    Public Overridable Sub Dispose()
        If _diagramData IsNot Nothing Then
            RemoveHandler _diagramData.DiagramDataChanged, AddressOf OnDiagramDataChanged
        End If
        If _viewWorld IsNot Nothing Then
            _viewWorld.Dispose()
            _viewWorld = Nothing
        End If
        _selectionManager.Dispose()
        _selectionMode.Dispose()
        _backdropSelectionMode.Dispose()
        _rectSelectionTool.Dispose()
        _rectZoomTool.Dispose()
        _hoverModeTT.Dispose()
        _camera2D.Dispose()
        _camera3D.Dispose()
        _templates.Dispose()
        _contextMenu.Dispose()
        _netconModes.Dispose()
        _openGLView.Dispose()
        _elements.Clear()
    End Sub

End Class
End Namespace
