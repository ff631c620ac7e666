' Holds the signal settings of a path segment in four fields under the parent's "Signals" schema
' child: controller stream, phase, a Phase2Enabled flag and a second phase. One handler passes
' each field's change event on as this object's DataChangedEvent. Merge clones the field schemas
' under a new parent, and AddChild then copies all four values. WriteXml reads each field from a
' child node of the same name. WriteText writes the fields back inside a "<Signals>" element in a
' fixed order, and writes nothing when the schema is not permitted. Dispose releases all four
' fields and the parent link.
Namespace TransytResults
Public Class SignalSettings
    Implements System.IDisposable, Core.IModelObject, ISignalSettings

    Private _Parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
    Private WithEvents _ControllerStream As Framework.DataModel.Types.MetaString
    Private WithEvents _Phase As Framework.DataModel.Types.MetaString
    Private WithEvents _Phase2Enabled As DataTypes.BoolDataItem
    Private WithEvents _Phase2 As Framework.DataModel.Types.MetaString

    'constructor for SignalSettings
    Public Sub New (parentIn as TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
        Me.New(parentIn, True)
    End Sub

    'constructor for SignalSettings
    Public Sub New (parentIn as TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, SetDefaults as Boolean)
        MyBase.New()
        _Parent = parentIn
        ' The parent's schema needs a "Signals" child; the result goes to the backing field of the
        ' Schema auto-property, which the clone constructor reads from its source.
        _Schema = _Parent.Schema.Children("Signals")
        _ControllerStream = new Framework.DataModel.Types.MetaString(Me, "ControllerStream")
        _Phase = new Framework.DataModel.Types.MetaString(Me, "Phase")
        _Phase2Enabled = new DataTypes.BoolDataItem(Me, "Phase2Enabled")
        _Phase2 = new Framework.DataModel.Types.MetaString(Me, "Phase2")

        ' All four fields are defaulted together; with SetDefaults False they stay as their
        ' constructors made them.
        if SetDefaults then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2Enabled)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2)
        end if

    End Sub

    'clone constructor for SignalSettings
    Public Sub New (parentIn as TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, itemToClone as SignalSettings)
        MyBase.New()
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' Each new field reuses the source field's schema, so the clone has the same shape but
        ' none of the values until AddChild runs.
        _ControllerStream = new Framework.DataModel.Types.MetaString(Me, itemToClone._ControllerStream.Schema)
        _Phase = new Framework.DataModel.Types.MetaString(Me, itemToClone._Phase.Schema)
        _Phase2Enabled = new DataTypes.BoolDataItem(Me, itemToClone._Phase2Enabled.Schema)
        _Phase2 = new Framework.DataModel.Types.MetaString(Me, itemToClone._Phase2.Schema)

    End Sub

    Public ReadOnly Property IsDisposed as Boolean Implements Core.IModelObject.IsDisposed
    Get
        Return _bDisposed
    End Get
    End Property

    Dim _bDisposed as Boolean = false

    Protected Overridable Overloads Sub Dispose(disposing as Boolean)

    ' Repeat calls do nothing; the flag is set even when disposing is False, so a later call with
    ' True releases no fields.
    If Not _bDisposed Then
        If disposing Then
            _ControllerStream.Dispose() : _ControllerStream = nothing
            _Phase.Dispose() : _Phase = nothing
            _Phase2Enabled.Dispose() : _Phase2Enabled = nothing
            _Phase2.Dispose() : _Phase2 = nothing
            _Parent = nothing
        End if
    End if

    _bDisposed = True
    End Sub

    Public Overloads Sub Dispose() implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' One handler covers all four fields, and caller stays the field that changed, so listeners
    ''' can tell the fields apart.
    ''' </summary>
    Private Sub DoDataChanged(caller as Core.IHierarchyNode, e as Core.IDataChangeArgs) Handles _ControllerStream.DataChangedEvent, _Phase.DataChangedEvent, _Phase2Enabled.DataChangedEvent, _Phase2.DataChangedEvent
        RaiseEvent DataChangedEvent(caller, e) 
    End Sub

    Public ReadOnly Property Parent as TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
    Get
        Return _Parent
    End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent as Core.IModelObject implements Core.IHierarchyNode.Parent
    Get
        Return _Parent
    End Get
    End Property

    Public ReadOnly Property Schema as SchemaModel.SchemaElement implements Core.IHierarchyNode.Schema

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllerStream as Framework.DataModel.Types.MetaString Implements ISignalSettings.ControllerStream
    Get
        Return _ControllerStream
    End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Phase as Framework.DataModel.Types.MetaString Implements ISignalSettings.Phase
    Get
        Return _Phase
    End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Phase2Enabled as DataTypes.BoolDataItem Implements ISignalSettings.Phase2Enabled
    Get
        Return _Phase2Enabled
    End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Phase2 as Framework.DataModel.Types.MetaString Implements ISignalSettings.Phase2
    Get
        Return _Phase2
    End Get
    End Property

    Public Function Merge(parentIn as Core.IModelObject) as Core.IModelObject implements Core.IModelObject.Merge

        ' parentIn is implicitly converted to PathSegmentsPathSegment, so it must be of that type.
        Dim clone as new SignalSettings(parentIn, Me) 
        clone.AddChild(Me)    
        Merge = clone

    End Function

    Public Sub AddChild (ItemToCopy as Core.IHierarchyNode) implements Core.IHierarchyNode.AddChild
        Dim PL as SignalSettings
        ' ItemToCopy must be a SignalSettings; any other type makes this implicit conversion throw
        ' InvalidCastException.
        PL = ItemToCopy
        ' Phase2 is copied whatever Phase2Enabled holds, so a copy with the flag off still carries
        ' the Phase2 value.
        Me._ControllerStream.CopyFrom(PL._ControllerStream)
        Me._Phase.CopyFrom(PL._Phase)
        Me._Phase2Enabled.CopyFrom(PL._Phase2Enabled)
        Me._Phase2.CopyFrom(PL._Phase2)
    End Sub

    Public Sub WriteXml (xmlNode as System.Xml.XmlNode) implements Core.IModelObject.WriteXml
        Dim pnNode as System.Xml.XmlNode

        ' Each node is looked up on its own; a missing one leaves that field's current value as it
        ' was, while the others are still read.
        pnNode = xmlNode.SelectSingleNode("ControllerStream")
        If pnNode IsNot Nothing Then
            _ControllerStream.ReadXml(pnNode)
        End If

        pnNode = xmlNode.SelectSingleNode("Phase")
        If pnNode IsNot Nothing Then
            _Phase.ReadXml(pnNode)
        End If

        pnNode = xmlNode.SelectSingleNode("Phase2Enabled")
        If pnNode IsNot Nothing Then
            _Phase2Enabled.ReadXml(pnNode)
        End If

        pnNode = xmlNode.SelectSingleNode("Phase2")
        If pnNode IsNot Nothing Then
            _Phase2.ReadXml(pnNode)
        End If

    End Sub

    Public Sub WriteText (sw as System.IO.StreamWriter) implements Core.IModelObject.WriteText
        Dim strXml as String

        ' When the schema is not permitted nothing is written, not even an empty Signals element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False then Exit Sub

        sw.WriteLine("<Signals>")
        ' The three MetaString fields are written from GetXmlText and the flag from its WriteXml
        ' result; in both cases empty text gives a self-closing element.
        strXml = _ControllerStream.GetXmlText
        If strXml = "" Then
            sw.Write("<ControllerStream/>")
        Else
            sw.Write("<ControllerStream>" & strXml & "</ControllerStream>")
        End If
        strXml = _Phase.GetXmlText
        If strXml = "" Then
            sw.Write("<Phase/>")
        Else
            sw.Write("<Phase>" & strXml & "</Phase>")
        End If
        strXml = _Phase2Enabled.WriteXml
        If strXml = "" Then
            sw.Write("<Phase2Enabled/>")
        Else
            sw.Write("<Phase2Enabled>" & strXml & "</Phase2Enabled>")
        End If
        ' Phase2 is written whether or not Phase2Enabled is set. Example: if ControllerStream text
        ' is 1 and Phase text is A, the second line starts
        ' "<ControllerStream>1</ControllerStream><Phase>A</Phase>".
        strXml = _Phase2.GetXmlText
        If strXml = "" Then
            sw.Write("<Phase2/>")
        Else
            sw.Write("<Phase2>" & strXml & "</Phase2>")
        End If

        ' The fields are written with Write, so all four share one line that ends with this
        ' closing tag.
        sw.WriteLine("</Signals>")

    End Sub


End Class
End Namespace
