' Holds the signal settings of a feeder path segment as four data items (controller stream, phase,
' a second-phase switch and a second phase) under the "Signals" schema element of the parent
' segment. Each item is built with Me as its owner, and its change events are passed on through
' this object's DataChangedEvent. Merge first builds an empty copy with the cloning constructor
' and then fills it through AddChild. WriteXml loads the items from an XML node, and WriteText
' writes them back out as tagged text. Dispose releases the items and the parent link, so no other
' member should be used after it.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml
Imports System.IO
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities
Imports DataTypes


Namespace TransytResults
Public Class FeederPathSegmentSignalSettings
    Implements IDisposable
    Implements IModelObject
    Implements ISignalSettings
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared only by Dispose(True); the Parent property returns it.
    ''' </summary>
    Private m_Parent As FeederPathSegment
    Public ReadOnly Property Parent() As FeederPathSegment
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly m_Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on OnChildDataChanged can subscribe to each
    ''' item's DataChangedEvent without AddHandler calls.
    ''' </summary>
    Private WithEvents _ControllerStream As Framework.DataModel.Types.MetaString
    Private WithEvents _Phase As Framework.DataModel.Types.MetaString
    Private WithEvents _Phase2Enabled As BoolDataItem
    Private WithEvents _Phase2 As Framework.DataModel.Types.MetaString

#Region "Properties"
    <CollectionItem(True, False)>
    Public ReadOnly Property ControllerStream() As Framework.DataModel.Types.MetaString Implements ISignalSettings.ControllerStream
        Get
            Return _ControllerStream
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property Phase() As Framework.DataModel.Types.MetaString Implements ISignalSettings.Phase
        Get
            Return _Phase
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Phase2Enabled() As BoolDataItem Implements ISignalSettings.Phase2Enabled
        Get
            Return _Phase2Enabled
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Phase2() As Framework.DataModel.Types.MetaString Implements ISignalSettings.Phase2
        Get
            Return _Phase2
        End Get
    End Property

#End Region


    Public Sub New(parentIn As FeederPathSegment)
        ' Chains to the main constructor with SetDefaults True, so items built this way start from
        ' their initialized field values.
        Me.New(parentIn, True)
    End Sub
    Public Sub New(parentIn As FeederPathSegment, SetDefaults As Boolean)

        m_Parent = parentIn

        ' The parent's schema must have a "Signals" child; the four items below look up their own
        ' schema entries by name under it.
        m_Schema = m_Parent.Schema.Children("Signals")

        _ControllerStream = New Framework.DataModel.Types.MetaString(Me, "ControllerStream")
        _Phase = New Framework.DataModel.Types.MetaString(Me, "Phase")
        _Phase2Enabled = New BoolDataItem(Me, "Phase2Enabled")
        _Phase2 = New Framework.DataModel.Types.MetaString(Me, "Phase2")

        ' When SetDefaults is False, InitializeFieldValue is skipped and each item keeps the state
        ' its constructor gave it.
        If SetDefaults Then
            ' Set Defaults
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2Enabled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2)
        End If
    End Sub
    ''' <summary>
    ''' Reuses itemToClone's schema objects for the class and for each item but copies no values.
    ''' Merge fills the values afterwards with AddChild.
    ''' </summary>
    Public Sub New(parentIn As FeederPathSegment, itemToClone As FeederPathSegmentSignalSettings)

        m_Parent = parentIn
        m_Schema = itemToClone.Schema


        _ControllerStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllerStream.Schema)
        _Phase = New Framework.DataModel.Types.MetaString(Me, itemToClone._Phase.Schema)
        _Phase2Enabled = New BoolDataItem(Me, itemToClone._Phase2Enabled.Schema)
        _Phase2 = New Framework.DataModel.Types.MetaString(Me, itemToClone._Phase2.Schema)
    End Sub

    Private m_IsDisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ' Dispose(bool disposing) executes in two distinct scenarios.
    ' If disposing equals true, the method has been called directly
    ' or indirectly by a user's code. Managed and unmanaged resources
    ' can be disposed.
    ' If disposing equals false, the method has been called by the 
    ' runtime from inside the finalizer and you should not reference 
    ' other objects. Only unmanaged resources can be disposed.
    Protected Overloads Overridable Sub Dispose(disposing As Boolean)
        ' Guards against a second release: a repeat call finds m_IsDisposed True and touches
        ' nothing.
        If Not m_IsDisposed Then
            If disposing Then
                ' Dispose of other managed resources.

                _ControllerStream.Dispose()
                _ControllerStream = Nothing

                _Phase.Dispose()
                _Phase = Nothing

                _Phase2Enabled.Dispose()
                _Phase2Enabled = Nothing

                _Phase2.Dispose()
                _Phase2 = Nothing

                ' Breaks the link to the parent so the disposed object no longer holds the
                ' segment.
                m_Parent = Nothing

            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) call will not release the
        ' items either.
        m_IsDisposed = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' parentIn must be a FeederPathSegment, else CType throws InvalidCastException. Building first and then
    ''' calling AddChild gives a copy attached to parentIn that holds Me's values.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parameter As New FeederPathSegmentSignalSettings(CType(parentIn, FeederPathSegment), Me)
        Parameter.AddChild(Me)
        Return Parameter
    End Function

    ''' <summary>
    ''' rhsParameter must be a FeederPathSegmentSignalSettings, else CType throws InvalidCastException. All four
    ''' items are copied, Phase2 included even when Phase2Enabled is off.
    ''' </summary>
    Public Sub AddChild(rhsParameter As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim rhs As FeederPathSegmentSignalSettings = CType(rhsParameter, FeederPathSegmentSignalSettings)

        _ControllerStream.CopyFrom(rhs._ControllerStream)
        _Phase.CopyFrom(rhs._Phase)
        _Phase2Enabled.CopyFrom(rhs._Phase2Enabled)
        _Phase2.CopyFrom(rhs._Phase2)
    End Sub

    ''' <summary>
    ''' Loads values into the items despite the name. It calls ReadXml on each item whose matching
    ''' child element is found, and an item whose element is missing keeps its current value.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim XMLChild As XmlNode = Nothing

        XMLChild = xmlNode.SelectSingleNode("ControllerStream")
        If Not XMLChild Is Nothing Then _ControllerStream.ReadXml(XMLChild)

        XMLChild = xmlNode.SelectSingleNode("Phase")
        If Not XMLChild Is Nothing Then _Phase.ReadXml(XMLChild)

        XMLChild = xmlNode.SelectSingleNode("Phase2Enabled")
        If Not XMLChild Is Nothing Then _Phase2Enabled.ReadXml(XMLChild)

        XMLChild = xmlNode.SelectSingleNode("Phase2")
        If Not XMLChild Is Nothing Then _Phase2.ReadXml(XMLChild)
    End Sub
    Public Sub WriteText(sw As StreamWriter) Implements IModelObject.WriteText
        ' Nothing is written, not even the Signals tags, when the schema is not permitted for this
        ' object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            sw.WriteLine("<Signals>")

            ' Each empty value becomes a self-closing tag. For example, a stream value of A writes
            ' "<ControllerStream>A</ControllerStream>". Items are written with Write and no line
            ' break, so the four elements share one line between the opening and closing Signals
            ' lines.
            Dim Value As String = _ControllerStream.GetXmlText()
            If Value = "" Then
                sw.Write("<ControllerStream/>")
            Else
                sw.Write("<ControllerStream>" & Value & "</ControllerStream>")
            End If

            Value = _Phase.GetXmlText()
            If Value = "" Then
                sw.Write("<Phase/>")
            Else
                sw.Write("<Phase>" & Value & "</Phase>")
            End If

            ' The switch is written from the bool item's WriteXml text rather than GetXmlText, but
            ' it follows the same empty and non-empty rule.
            Value = _Phase2Enabled.WriteXml()
            If Value = "" Then
                sw.Write("<Phase2Enabled/>")
            Else
                sw.Write("<Phase2Enabled>" & Value & "</Phase2Enabled>")
            End If

            Value = _Phase2.GetXmlText()
            If Value = "" Then
                sw.Write("<Phase2/>")
            Else
                sw.Write("<Phase2>" & Value & "</Phase2>")
            End If

            sw.WriteLine("</Signals>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four items and raises DataChangedEvent with the original sender, so
    ''' listeners can tell which item changed.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ControllerStream.DataChangedEvent, _Phase.DataChangedEvent, _Phase2Enabled.DataChangedEvent, _Phase2.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
