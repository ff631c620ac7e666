' Models the Netcon node of a TRANSYTDATA object as a fixed set of nine child objects (labels,
' windows, backgrounds, models, compass, settings, scale, views, flythroughs) plus one TempData
' string. Every operation walks that same set: the constructors create each child, Dispose tears
' each down, WriteXml loads each from its named XML element, WriteText emits each inside <Netcon>,
' and one handler forwards every child's change events. Merge runs in two steps: the clone
' constructor builds children that share the source's schemas, then AddChild copies the source's
' contents into them. The schema lookup must come before any child is built, because children such
' as LabelList read this object's Schema in their constructors.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports BendContracts

Namespace TransytResults

    Public Class NetconRoot
        Implements IModelObject
        Implements IScene
        Implements IDisposable

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Owner of this node. Set only by the constructors and cleared on dispose;
        ''' IHierarchyNode.Parent returns the same object.
        ''' </summary>
        Private parentData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA

        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
            Get
                Return parentData
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentData
            End Get
        End Property

        Private ReadOnly schemaElement As SchemaElement

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return schemaElement
            End Get
        End Property


        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Labels As" or "Public ReadOnly Property Labels As", as the code generator searches for this.

        Private WithEvents _Labels As LabelList

        ''' <summary>
        ''' Each interface property returns the same instance as the matching public, concretely
        ''' typed property, so both views always see one child object.
        ''' </summary>
        Private ReadOnly Property IScene_Labels() As ILabelList Implements IScene.Labels
            Get
                Return _Labels
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Labels() As LabelList
            Get
                Return _Labels
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Windows As" or "Public ReadOnly Property Windows As", as the code generator searches for this.

        Private WithEvents _Windows As NetconWindows

        Private ReadOnly Property IScene_Windows() As IWindowList Implements IScene.Windows
            Get
                Return _Windows
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Windows() As NetconWindows
            Get
                Return _Windows
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Backgrounds As" or "Public ReadOnly Property Backgrounds As", as the code generator searches for this.

        Private WithEvents _Backgrounds As BackgroundList

        Private ReadOnly Property IScene_Backgrounds() As IBackgroundList Implements IScene.Backgrounds
            Get
                Return _Backgrounds
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Backgrounds() As BackgroundList
            Get
                Return _Backgrounds
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Models As" or "Public ReadOnly Property Models As", as the code generator searches for this.

        Private WithEvents _Models As ModelList

        Private ReadOnly Property IScene_Models() As IModelList Implements IScene.Models
            Get
                Return _Models
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Models() As ModelList
            Get
                Return _Models
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Compass As" or "Public ReadOnly Property Compass As", as the code generator searches for this.

        Private WithEvents _Compass As CompassItem

        Private ReadOnly Property IScene_Compass() As ICompass Implements IScene.Compass
            Get
                Return _Compass
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Compass() As CompassItem
            Get
                Return _Compass
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Settings As" or "Public ReadOnly Property Settings As", as the code generator searches for this.

        Private WithEvents _Settings As DiagramSettings

        Private ReadOnly Property IScene_Settings() As IViewerSettings Implements IScene.Settings
            Get
                Return _Settings
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Settings() As DiagramSettings
            Get
                Return _Settings
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Scale As" or "Public ReadOnly Property Scale As", as the code generator searches for this.

        Private WithEvents _Scale As NetconScale

        Private ReadOnly Property IScene_Scale() As IScaleSettings Implements IScene.Scale
            Get
                Return _Scale
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Scale() As NetconScale
            Get
                Return _Scale
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Views As" or "Public ReadOnly Property Views As", as the code generator searches for this.

        Private WithEvents _Views As TRANSYTDataModel.TRANSYTData.Views

        Private ReadOnly Property IScene_Views() As IViewList Implements IScene.Views
            Get
                Return _Views
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Views() As TRANSYTDataModel.TRANSYTData.Views
            Get
                Return _Views
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Child Controls Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _Flythroughs As" or "Public ReadOnly Property Flythroughs As", as the code generator searches for this.

        Private WithEvents _Flythroughs As FlyThroughGroup

        Private ReadOnly Property IScene_Flythroughs() As IFlythroughList Implements IScene.Flythroughs
            Get
                Return _Flythroughs
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Flythroughs() As FlyThroughGroup
            Get
                Return _Flythroughs
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'MetaString Declaration
        '- - - - - - - - - - - - - -
        'Do not change "Private _TempData As" or "Public ReadOnly Property TempData As", as the code generator searches for this.

        Private WithEvents _TempData As Framework.DataModel.Types.MetaString

        <CollectionItem(True, False)> _
        Public ReadOnly Property TempData() As Framework.DataModel.Types.MetaString
            Get
                Return _TempData
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Constructors
        '- - - - - - - - - - - - - -
        Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' SetDefaults is passed to every child and also decides whether TempData gets an initial
        ''' value. The one-argument constructor passes True.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, SetDefaults As Boolean)
            parentData = parentIn
            ' Must run before the children are created: LabelList's constructor reads
            ' parentRoot.Schema.Children("Labels"), which would fail while this field is still
            ' unset.
            schemaElement = parentData.Schema.Children("Netcon")

            _Labels = New LabelList(Me, SetDefaults)
            _Windows = New NetconWindows(Me, SetDefaults)
            _Backgrounds = New BackgroundList(Me, SetDefaults)
            _Models = New ModelList(Me, SetDefaults)
            _Compass = New CompassItem(Me, SetDefaults)
            _Settings = New DiagramSettings(Me, SetDefaults)
            _Scale = New NetconScale(Me, SetDefaults)
            _Views = New TRANSYTDataModel.TRANSYTData.Views(Me, SetDefaults)
            _Flythroughs = New FlyThroughGroup(Me, SetDefaults)

            ' TempData is named "TempData" here, matching the element name that WriteXml looks for
            ' and WriteText emits.
            _TempData = New Framework.DataModel.Types.MetaString(DirectCast(Me, IModelObject), "TempData")
            If SetDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TempData)


        End Sub

        ''' <summary>
        ''' Clone constructor. Each child is built through its own clone constructor from the
        ''' matching child of itemToClone; for LabelList that copies only the schema, leaving the
        ''' list empty. TempData likewise gets only the schema, and no default is applied. The
        ''' actual values arrive later through AddChild.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, itemToClone As NetconRoot)
            parentData = parentIn
            schemaElement = itemToClone.Schema

            _Labels = New LabelList(Me, itemToClone._Labels)
            _Windows = New NetconWindows(Me, itemToClone._Windows)
            _Backgrounds = New BackgroundList(Me, itemToClone._Backgrounds)
            _Models = New ModelList(Me, itemToClone._Models)
            _Compass = New CompassItem(Me, itemToClone._Compass)
            _Settings = New DiagramSettings(Me, itemToClone._Settings)
            _Scale = New NetconScale(Me, itemToClone._Scale)
            _Views = New TRANSYTDataModel.TRANSYTData.Views(Me, itemToClone._Views)
            _Flythroughs = New FlyThroughGroup(Me, itemToClone._Flythroughs)

            ' Only the schema is copied here; the string value is copied by CopyFrom in AddChild.
            _TempData = New Framework.DataModel.Types.MetaString(DirectCast(Me, IModelObject), itemToClone._TempData.Schema)


        End Sub

        '- - - - - - - - - - - - - -
        'destructors
        '- - - - - - - - - - - - - -
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag makes repeated calls no-ops, so children are never disposed twice.
            If Not disposedValue Then

                If disposing Then

                    ' Each child is disposed before its field is cleared, which lets child lists
                    ' such as LabelList dispose their own items.
                    _Labels.Dispose()
                    _Labels = Nothing
                    _Windows.Dispose()
                    _Windows = Nothing
                    _Backgrounds.Dispose()
                    _Backgrounds = Nothing
                    _Models.Dispose()
                    _Models = Nothing
                    _Compass.Dispose()
                    _Compass = Nothing
                    _Settings.Dispose()
                    _Settings = Nothing
                    _Scale.Dispose()
                    _Scale = Nothing
                    _Views.Dispose()
                    _Views = Nothing
                    _Flythroughs.Dispose()
                    _Flythroughs = Nothing

                    _TempData.Dispose()
                    _TempData = Nothing


                    ' The parent reference is dropped last; after this, Parent returns Nothing.
                    parentData = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        '- - - - - - - - - - - - - -
        '- - - - - - - - - - - - - -
        'Methods
        '- - - - - - - - - - - - - -
        '- - - - - - - - - - - - - -

        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' newParent must be a TRANSYTDATA; any other type makes DirectCast throw
            ' InvalidCastException.
            Dim parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA = DirectCast(newParent, TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
            Dim returnClass As NetconRoot = New NetconRoot(parentIn, Me)
            ' Copies this root's contents into the new shell. Its children were built from this
            ' root's children, so each pair shares a schema.
            returnClass.AddChild(Me)
            Return returnClass
        End Function

        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' source must be a NetconRoot, otherwise DirectCast throws.
            Dim sourceRoot As NetconRoot = DirectCast(source, NetconRoot)

            ' Copying is delegated child by child. For Labels the target list is cleared first and
            ' then filled with merged copies, so old labels do not survive.
            _Labels.AddChild(sourceRoot._Labels)
            _Windows.AddChild(sourceRoot._Windows)
            _Backgrounds.AddChild(sourceRoot._Backgrounds)
            _Models.AddChild(sourceRoot._Models)
            _Compass.AddChild(sourceRoot._Compass)
            _Settings.AddChild(sourceRoot._Settings)
            _Scale.AddChild(sourceRoot._Scale)
            _Views.AddChild(sourceRoot._Views)
            _Flythroughs.AddChild(sourceRoot._Flythroughs)

            ' TempData is a plain value, so it is copied with CopyFrom instead of AddChild.
            _TempData.CopyFrom(sourceRoot._TempData)

        End Sub

        ''' <summary>
        ''' Reads the model from node despite the name. Each child element is optional and looked up
        ''' by name, so the order of elements in the input does not matter. A missing element leaves
        ''' that child as it was, for example with the defaults set in the constructor.
        ''' SelectSingleNode takes only the first matching element of each name.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml

            Dim xmlNode_ChildLabels As XmlNode = node.SelectSingleNode("Labels")
            If xmlNode_ChildLabels IsNot Nothing Then
                _Labels.WriteXml(xmlNode_ChildLabels)
            End If

            Dim xmlNode_ChildWindows As XmlNode = node.SelectSingleNode("Windows")
            If xmlNode_ChildWindows IsNot Nothing Then
                _Windows.WriteXml(xmlNode_ChildWindows)
            End If

            Dim xmlNode_ChildBackgrounds As XmlNode = node.SelectSingleNode("Backgrounds")
            If xmlNode_ChildBackgrounds IsNot Nothing Then
                _Backgrounds.WriteXml(xmlNode_ChildBackgrounds)
            End If

            Dim xmlNode_ChildModels As XmlNode = node.SelectSingleNode("Models")
            If xmlNode_ChildModels IsNot Nothing Then
                _Models.WriteXml(xmlNode_ChildModels)
            End If

            Dim xmlNode_ChildCompass As XmlNode = node.SelectSingleNode("Compass")
            If xmlNode_ChildCompass IsNot Nothing Then
                _Compass.WriteXml(xmlNode_ChildCompass)
            End If

            Dim xmlNode_ChildSettings As XmlNode = node.SelectSingleNode("Settings")
            If xmlNode_ChildSettings IsNot Nothing Then
                _Settings.WriteXml(xmlNode_ChildSettings)
            End If

            Dim xmlNode_ChildScale As XmlNode = node.SelectSingleNode("Scale")
            If xmlNode_ChildScale IsNot Nothing Then
                _Scale.WriteXml(xmlNode_ChildScale)
            End If

            Dim xmlNode_ChildViews As XmlNode = node.SelectSingleNode("Views")
            If xmlNode_ChildViews IsNot Nothing Then
                _Views.WriteXml(xmlNode_ChildViews)
            End If

            Dim xmlNode_ChildFlythroughs As XmlNode = node.SelectSingleNode("Flythroughs")
            If xmlNode_ChildFlythroughs IsNot Nothing Then
                _Flythroughs.WriteXml(xmlNode_ChildFlythroughs)
            End If

            Dim xmlNode_ChildTempData As XmlNode = node.SelectSingleNode("TempData")
            If xmlNode_ChildTempData IsNot Nothing Then
                ' TempData loads through ReadXml, unlike the children, which load through their
                ' own WriteXml.
                _TempData.ReadXml(xmlNode_ChildTempData)
            End If


        End Sub

        '- - - - - - - - - - - - - -
        'WriteXML Functionality:
        'If MetaItem (or any member), simply write like this: xmlTextWriter.WriteElementString("ItemName", itemvalue)
        'If ItemNest, call ItemNest.WriteText
        '- - - - - - - - - - - - - -
        Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText

            ' When the schema is not permitted, nothing is written, so none of the children or
            ' TempData appear either.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
                Return
            End If

            ' Children are written in the fixed order below, which sets the layout of the output
            ' inside <Netcon>.
            writer.WriteLine("<Netcon>")

            _Labels.WriteText(writer)
            _Windows.WriteText(writer)
            _Backgrounds.WriteText(writer)
            _Models.WriteText(writer)
            _Compass.WriteText(writer)
            _Settings.WriteText(writer)
            _Scale.WriteText(writer)
            _Views.WriteText(writer)
            _Flythroughs.WriteText(writer)

            ' An empty string gives the self-closing <TempData/>. Any other text is inserted
            ' between the tags exactly as GetXmlText returned it.
            Dim TempDataStr As String = _TempData.GetXmlText()
            If TempDataStr = "" Then
                ' Write is used, not WriteLine, so the closing tag follows on the same line: with
                ' GetXmlText returning "abc" the output line is <TempData>abc</TempData></Netcon>.
                writer.Write("<TempData/>")
            Else
                writer.Write("<TempData>" & TempDataStr & "</TempData>")
            End If


            writer.WriteLine("</Netcon>")

        End Sub

        ''' <summary>
        ''' One handler serves all ten members. Sender and args pass through unchanged, so a change
        ''' to a label travels from the label collection through LabelList to here and reaches this
        ''' root's listeners with its original sender.
        ''' </summary>
        Private Sub Child_DataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Labels.DataChangedEvent, _Windows.DataChangedEvent, _Backgrounds.DataChangedEvent, _Models.DataChangedEvent, _Compass.DataChangedEvent, _Settings.DataChangedEvent, _Scale.DataChangedEvent, _Views.DataChangedEvent, _Flythroughs.DataChangedEvent, _TempData.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
