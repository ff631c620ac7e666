' Holds the drawn geometry of one network connection beneath an EntryLinkSourcesSource: a
' container of bends, a UFS number, and four vectors giving the positions and projections at the
' start and end of a Bezier curve. A copy is made in two steps. The cloning constructor builds
' empty fields from the source's schemas, then AddChild copies the values across, and Merge runs
' both steps in that order. WriteXml reads values in from an XML node, and WriteText writes them
' out as tagged text. Every change event raised by a child is passed on through this object's
' DataChangedEvent, and Dispose releases all the children.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types

Namespace TransytResults

    '-------------------------------------------------------------------------------------------
    '--------------------------------Netcon--------------------------------
    '-------------------------------------------------------------------------------------------
    Public Class EntryLinkSourceNetcon
        Implements IDisposable, IModelObject, ILinkGeometry

        ''' <summary>
        ''' Set by every constructor and cleared in Dispose, so Parent returns Nothing once the
        ''' object is disposed.
        ''' </summary>
        Private _Parent As EntryLinkSourcesSource 'adds parent reference to item
        ReadOnly Property Parent As EntryLinkSourcesSource
            Get
                Parent = _Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit implementation that lets generic hierarchy code reach the same parent typed as
        ''' IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Every child field is built against this element, which is either looked up from the
        ''' parent's schema or taken from the object being cloned.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement 'Adds schema reference to item
        ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Schema = _Schema
            End Get
        End Property

        ''' <summary>
        ''' The fields are declared WithEvents so that the Handles clause on Attribute_DataChanged
        ''' subscribes to them. Setting a field to Nothing in Dispose also drops that subscription.
        ''' </summary>
        Private WithEvents _Bends As BendContainer
        Private WithEvents _UFS As DoubleField
        Private WithEvents _BezierStrPos As MetaVector
        Private WithEvents _BezierStrProjection As MetaVector
        Private WithEvents _BezierEndPos As MetaVector
        Private WithEvents _BezierEndProjection As MetaVector

        ''' <summary>
        ''' Delegates with SetDefaults True, so a plainly constructed object starts from initialized
        ''' default values.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema comes from the parent schema's child named "Netcon", so the parent and its
        ''' schema must already be set when this runs.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource, SetDefaults As Boolean)
            _Parent = parentIn
            'assign schema
            _Schema = _Parent.Schema.Children.Item("Netcon")

            'initialize its collections
            _Bends = New BendContainer(Me, SetDefaults)

            'initialize attributes
            _UFS = New DoubleField(Me, "UFS")
            _BezierStrPos = New MetaVector(Me, "BezierStrPos")
            _BezierStrProjection = New MetaVector(Me, "BezierStrProjection")
            _BezierEndPos = New MetaVector(Me, "BezierEndPos")
            _BezierEndProjection = New MetaVector(Me, "BezierEndProjection")

            ' When SetDefaults is False the attribute fields keep whatever state their
            ' constructors gave them, and the same flag is also passed to the bend container
            ' above.
            If SetDefaults Then

                'initialize attributes to default values
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UFS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrPos)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrProjection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndPos)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndProjection)

            End If

        End Sub

        ''' <summary>
        ''' Only schemas are taken from itemToClone here and no values are copied. A caller needs
        ''' AddChild afterwards to fill the values, as Merge does.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource, itemToClone As EntryLinkSourceNetcon)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            'initialize its collections
            _Bends = New BendContainer(Me, itemToClone._Bends)

            'initialize attributes
            _UFS = New DoubleField(Me, itemToClone._UFS.Schema)
            _BezierStrPos = New MetaVector(Me, itemToClone._BezierStrPos.Schema)
            _BezierStrProjection = New MetaVector(Me, itemToClone._BezierStrProjection.Schema)
            _BezierEndPos = New MetaVector(Me, itemToClone._BezierEndPos.Schema)
            _BezierEndProjection = New MetaVector(Me, itemToClone._BezierEndProjection.Schema)

        End Sub

        'implement interface
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' parentIn must be a EntryLinkSourcesSource. Any other type makes this conversion throw
            ' InvalidCastException.
            Dim newParent As EntryLinkSourcesSource = parentIn
            ' The structure is built under the new parent first, because AddChild writes into
            ' fields that must already exist.
            Dim NewObject As New EntryLinkSourceNetcon(newParent, Me)
            NewObject.AddChild(Me)
            Return NewObject
        End Function

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Copies bends and attribute values from another EntryLinkSourceNetcon. Any other type fails the
        ''' conversion with InvalidCastException.
        ''' </summary>
        Public Sub AddChild(itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Implicit conversion, so a node of any other type throws InvalidCastException before
            ' anything is copied.
            Dim FromObject As EntryLinkSourceNetcon = itemToCloneFrom
            ' Bends are copied through the container's own AddChild, while the scalar and vector
            ' fields use CopyFrom.
            Me._Bends.AddChild(FromObject._Bends)
            Me._UFS.CopyFrom(FromObject._UFS)
            Me._BezierStrPos.CopyFrom(FromObject._BezierStrPos)
            Me._BezierStrProjection.CopyFrom(FromObject._BezierStrProjection)
            Me._BezierEndPos.CopyFrom(FromObject._BezierEndPos)
            Me._BezierEndProjection.CopyFrom(FromObject._BezierEndProjection)

        End Sub


        ''' <summary>
        ''' Reads data in: each child element is looked up by name relative to xmlNode, and an
        ''' element that is absent leaves the matching field unchanged.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim XMLAttr As System.Xml.XmlNode


            ' The whole Bends subtree is handed to the container, which parses its own items.
            XMLAttr = xmlNode.SelectSingleNode("Bends")

            If XMLAttr IsNot Nothing Then
                Me._Bends.WriteXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("UFS")

            If XMLAttr IsNot Nothing Then
                Me._UFS.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("BezierStrPos")

            If XMLAttr IsNot Nothing Then
                Me._BezierStrPos.LoadFromXml(XMLAttr)
            End If


            XMLAttr = xmlNode.SelectSingleNode("BezierStrProjection")

            If XMLAttr IsNot Nothing Then
                Me._BezierStrProjection.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("BezierEndPos")

            If XMLAttr IsNot Nothing Then
                Me._BezierEndPos.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("BezierEndProjection")

            If XMLAttr IsNot Nothing Then
                Me._BezierEndProjection.LoadFromXml(XMLAttr)
            End If


        End Sub

        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

            ' When the checker rejects this schema nothing at all is written, not even empty tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                streamWriter.WriteLine("<Netcon>")
                Dim Output As String

                ' Bends output appears immediately after the opening tag, ahead of every
                ' attribute.
                Me._Bends.WriteText(streamWriter)

                ' UFS is formatted with ToXmlValue, while the vectors use SaveToXml. In both cases
                ' an empty result produces a self-closing tag instead of an empty pair.
                Output = Me._UFS.ToXmlValue()
                If Output = "" Then
                    streamWriter.Write("<UFS/>")
                Else
                    streamWriter.Write("<UFS>" & Output & "</UFS>")
                End If

                ' For example, a non-empty result R is written as "<BezierStrPos>" & R &
                ' "</BezierStrPos>". Write adds no line break, so all the attribute elements end
                ' up on one line.
                Output = Me._BezierStrPos.SaveToXml()
                If Output = "" Then
                    streamWriter.Write("<BezierStrPos/>")
                Else
                    streamWriter.Write("<BezierStrPos>" & Output & "</BezierStrPos>")
                End If

                Output = Me._BezierStrProjection.SaveToXml()
                If Output = "" Then
                    streamWriter.Write("<BezierStrProjection/>")
                Else
                    streamWriter.Write("<BezierStrProjection>" & Output & "</BezierStrProjection>")
                End If


                Output = Me._BezierEndPos.SaveToXml()
                If Output = "" Then
                    streamWriter.Write("<BezierEndPos/>")
                Else
                    streamWriter.Write("<BezierEndPos>" & Output & "</BezierEndPos>")
                End If

                Output = Me._BezierEndProjection.SaveToXml()
                If Output = "" Then
                    streamWriter.Write("<BezierEndProjection/>")
                Else
                    streamWriter.Write("<BezierEndProjection>" & Output & "</BezierEndProjection>")
                End If

                ' WriteLine ends the block, so the next sibling element starts on a fresh line.
                streamWriter.WriteLine("</Netcon>")
            End If

        End Sub

        'passes data changes of the collections and attributes on
        Private Sub Attribute_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
            ' The original sender is passed on unchanged, so listeners see which child changed
            ' rather than this object.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        '-------------------------------vars for disposing-------------------------------------
        Private Disposed As Boolean
        ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                IsDisposed = Disposed
            End Get
        End Property


        ''' <summary>
        ''' The Disposed flag makes repeated calls do nothing. With disposing False the children are
        ''' left alone but the object is still marked disposed.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Disposed Then Exit Sub
            If disposing Then
                'dispose attributes
                Me._Bends.Dispose()
                ' Setting each field to Nothing after its Dispose detaches the WithEvents handler
                ' and prevents further use of the released child.
                Me._Bends = Nothing
                Me._UFS.Dispose()
                Me._UFS = Nothing
                Me._BezierStrPos.Dispose()
                Me._BezierStrPos = Nothing
                Me._BezierStrProjection.Dispose()
                Me._BezierStrProjection = Nothing
                Me._BezierEndPos.Dispose()
                Me._BezierEndPos = Nothing
                Me._BezierEndProjection.Dispose()
                Me._BezierEndProjection = Nothing


                'dispose objects
                Me._Parent = Nothing
            End If
            ' This is set after child disposal, so an exception thrown by a child leaves the
            ' object marked as not disposed.
            Me.Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' All cleanup has already run in Dispose(True), so the finalizer is suppressed.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns the same container as the public Bends property, exposed through the interface
        ''' type.
        ''' </summary>
        Private ReadOnly Property ILinkGeometry_Bends As IBendCollection Implements ILinkGeometry.Bends
            Get
                Return _Bends
            End Get
        End Property

        'Collection holding the points of inflexion on the upstream stop line (the lower numbered end) of the connection  This is a list of coordinates relative to those of the end node.
        <CollectionItem(True, False)>
        Public ReadOnly Property Bends As BendContainer
            Get
                Return _Bends
            End Get
        End Property


        ''' <summary>
        ''' The field object itself is returned, so callers change the value in place and the change
        ''' is reported through DataChangedEvent.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UFS As DoubleField Implements ILinkGeometry.UFS
            Get
                Return _UFS
            End Get
        End Property


        'Vector to control point.
        <CollectionItem(True, False)>
        Public ReadOnly Property BezierStrPos As MetaVector Implements ILinkGeometry.BezierStrPos
            Get
                Return _BezierStrPos
            End Get
        End Property

        ''' <summary>
        ''' Pairs with BezierStrPos to describe the start of the curve. BezierEndPos and
        ''' BezierEndProjection describe its end.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BezierStrProjection As MetaVector Implements ILinkGeometry.BezierStrProjection
            Get
                Return _BezierStrProjection
            End Get
        End Property


        'Vector to control point.
        <CollectionItem(True, False)>
        Public ReadOnly Property BezierEndPos As MetaVector Implements ILinkGeometry.BezierEndPos
            Get
                Return _BezierEndPos
            End Get
        End Property

        ''' <summary>
        ''' Becomes Nothing after Dispose, like every other child accessor here.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BezierEndProjection As MetaVector Implements ILinkGeometry.BezierEndProjection
            Get
                Return _BezierEndProjection
            End Get
        End Property


    End Class

End Namespace
