' Holds six flare result values for one parent results node and moves them between the data model
' and XML. Construction looks up the "Flare" schema under the parent's schema and builds each
' field against this object; the default constructor then gives every field its initial value.
' WriteXml fills the fields from child elements of an XML node, and WriteText emits a <Flare>
' block only when the schema is permitted for this object. Merge combines the cloning constructor
' with AddChild to copy the values under a new parent. Change events from every field are
' re-raised as this object's own DataChangedEvent, and Dispose releases the fields and the parent
' link.
Imports TRANSYTDataModel
Imports Framework.DataModel.Types
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class FeederPathSegmentFlareResults
    Implements IDisposable
    Implements IModelObject
    Implements TRANSYTData.IResultsFlare


#Region "Class-Level Declarations"
    ''' <summary>
    ''' Raised with the original sender and args whenever any of the six fields reports a change;
    ''' OnItemDataChanged does the forwarding.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owner of this node; it is not ReadOnly because Dispose clears it, after which Parent returns
    ''' Nothing.
    ''' </summary>
    Private myParentResultsLink As ResultsNode
    ''' <summary>
    ''' Fixed at construction: either the parent's "Flare" child schema or the schema of the item
    ''' being cloned. WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly mySchema As SchemaElement
#End Region

#Region "Accessors (properties)"

    Public ReadOnly Property Parent() As ResultsNode
        Get
            Parent = myParentResultsLink
        End Get
    End Property

    ''' <summary>
    ''' Explicit IHierarchyNode member returning the same parent typed as IModelObject, so the
    ''' public Parent can expose the more specific ResultsNode.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myParentResultsLink
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements TRANSYTData.IResultsFlare.Schema
        Get
            Schema = mySchema
        End Get
    End Property

    'VARIABLES************************************

    Private WithEvents _FlarePresent As BoolDataItem
    ''' <summary>
    ''' The backing fields are declared WithEvents, so assigning one hooks its DataChangedEvent to
    ''' OnItemDataChanged, and setting it to Nothing in Dispose unhooks it again.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property FlarePresent() As BoolDataItem Implements TRANSYTData.IResultsFlare.FlarePresent
        Get
            FlarePresent = _FlarePresent
        End Get
    End Property

    Private WithEvents _FlareComponents As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property FlareComponents() As MetaString Implements TRANSYTData.IResultsFlare.FlareComponents
        Get
            FlareComponents = _FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements TRANSYTData.IResultsFlare.DegreeOfSaturation
        Get
            DegreeOfSaturation = _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTData.IResultsFlare.MeanMaxQueue
        Get
            MeanMaxQueue = _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements TRANSYTData.IResultsFlare.CalculatedCapacity
        Get
            CalculatedCapacity = _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements TRANSYTData.IResultsFlare.PracticalReserveCapacity
        Get
            PracticalReserveCapacity = _PracticalReserveCapacity
        End Get
    End Property

#End Region

#Region "Constructors and Cloning Method"
    ''' <summary>
    ''' Same as passing SetDefaults True, so every field is given its initial value.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing and its schema must have a "Flare" child, because that lookup
    ''' runs before anything else. The parent and schema are set before the fields are built, so
    ''' both are in place by the time each field constructor receives Me.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode, ByVal SetDefaults As Boolean)
        myParentResultsLink = parentIn
        Me.mySchema = myParentResultsLink.Schema.Children("Flare")

        'VARIABLES**********************************

        'Variable FlarePresent---------------------------------- 
        Me._FlarePresent = New BoolDataItem(Me, "FlarePresent")

        'Variable FlareComponents---------------------------------- 
        Me._FlareComponents = New MetaString(Me, "FlareComponents")

        'Variable DegreeOfSaturation---------------------------------- 
        Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")

        'Variable MeanMaxQueue---------------------------------- 
        Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")

        'Variable CalculatedCapacity---------------------------------- 
        Me._CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")

        'Variable PracticalReserveCapacity---------------------------------- 
        Me._PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        ' With SetDefaults False, the fields are left exactly as their constructors made them,
        ' without InitializeFieldValue.
        If SetDefaults Then
            'VARIABLES**********************************

            'Variable FlarePresent---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlarePresent)

            'Variable FlareComponents---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlareComponents)

            'Variable DegreeOfSaturation---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)

            'Variable MeanMaxQueue---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)

            'Variable CalculatedCapacity---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)

            'Variable PracticalReserveCapacity---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)

        End If
    End Sub

    ''' <summary>
    ''' Builds an object with the same shape, for Merge. The schema is taken from itemToClone rather
    ''' than looked up under parentIn, and each field is created from the source field's schema
    ''' instead of from a name. No values are copied and no defaults are set here; Merge fills the
    ''' values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FeederPathSegmentFlareResults)
        myParentResultsLink = parentIn
        Me.mySchema = itemToClone.Schema

        'VARIABLES**********************************

        'Variable FlarePresent----------------------------------
        Me._FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)

        'Variable FlareComponents----------------------------------
        Me._FlareComponents = New MetaString(Me, itemToClone._FlareComponents.Schema)

        'Variable DegreeOfSaturation----------------------------------
        Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)

        'Variable MeanMaxQueue----------------------------------
        Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)

        'Variable CalculatedCapacity----------------------------------
        Me._CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)

        'Variable PracticalReserveCapacity----------------------------------
        Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
    End Sub

    ''' <summary>
    ''' Returns a copy attached to parent. The cloning constructor shapes the new object, then
    ''' AddChild copies the six values from Me into it; the original is not changed. parent must be
    ''' a ResultsNode or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentNode As ResultsNode = DirectCast(parent, ResultsNode)
        Dim cloned As New FeederPathSegmentFlareResults(parentNode, Me)
        cloned.AddChild(Me)
        Return cloned
    End Function

#End Region

#Region "Copy Method"

    ''' <summary>
    ''' Replaces all six values with those of other, which must be a FeederPathSegmentFlareResults.
    ''' </summary>
    Public Sub AddChild(ByVal other As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' DirectCast throws InvalidCastException for any other type. Nothing passes the cast and
        ' then raises NullReferenceException when the first CopyFrom reads its field.
        Dim otherNode As FeederPathSegmentFlareResults = DirectCast(other, FeederPathSegmentFlareResults)

        'VARIABLES**************************************************
        Me._FlarePresent.CopyFrom(otherNode._FlarePresent)
        Me._FlareComponents.CopyFrom(otherNode._FlareComponents)
        Me._DegreeOfSaturation.CopyFrom(otherNode._DegreeOfSaturation)
        Me._MeanMaxQueue.CopyFrom(otherNode._MeanMaxQueue)
        Me._CalculatedCapacity.CopyFrom(otherNode._CalculatedCapacity)
        Me._PracticalReserveCapacity.CopyFrom(otherNode._PracticalReserveCapacity)
    End Sub
#End Region

#Region "XML Load Method"
    ''' <summary>
    ''' Reads rather than writes: each field is filled from the direct child element of xmlNode that
    ''' has the field's name, since SelectSingleNode treats the name as a relative XPath. A missing
    ''' element leaves that field untouched, so a partial node updates only the values it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        'VARIABLES**************************************************

        'Variable FlarePresent---------------------------------- 
        Dim cFlarePresentNode As XmlNode = xmlNode.SelectSingleNode("FlarePresent")
        If IsNothing(cFlarePresentNode) = False Then
            ' FlarePresent and FlareComponents load through ReadXml, while the other four fields
            ' use LoadFromXml.
            _FlarePresent.ReadXml(cFlarePresentNode)
        End If

        'Variable FlareComponents---------------------------------- 
        Dim cFlareComponentsNode As XmlNode = xmlNode.SelectSingleNode("FlareComponents")
        If IsNothing(cFlareComponentsNode) = False Then
            _FlareComponents.ReadXml(cFlareComponentsNode)
        End If

        'Variable DegreeOfSaturation---------------------------------- 
        Dim cDegreeOfSaturationNode As XmlNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If IsNothing(cDegreeOfSaturationNode) = False Then
            _DegreeOfSaturation.LoadFromXml(cDegreeOfSaturationNode)
        End If

        'Variable MeanMaxQueue---------------------------------- 
        Dim cMeanMaxQueueNode As XmlNode = xmlNode.SelectSingleNode("MeanMaxQueue")
        If IsNothing(cMeanMaxQueueNode) = False Then
            _MeanMaxQueue.LoadFromXml(cMeanMaxQueueNode)
        End If

        'Variable CalculatedCapacity---------------------------------- 
        Dim cCalculatedCapacityNode As XmlNode = xmlNode.SelectSingleNode("CalculatedCapacity")
        If IsNothing(cCalculatedCapacityNode) = False Then
            _CalculatedCapacity.LoadFromXml(cCalculatedCapacityNode)
        End If

        'Variable PracticalReserveCapacity---------------------------------- 
        Dim cPracticalReserveCapacityNode As XmlNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If IsNothing(cPracticalReserveCapacityNode) = False Then
            _PracticalReserveCapacity.LoadFromXml(cPracticalReserveCapacityNode)
        End If
    End Sub
#End Region

#Region "XML Save Method"
    ''' <summary>
    ''' Writes a &lt;Flare&gt; element to streamWriter, or nothing at all when
    ''' PermittedTrafficChecker rejects mySchema for this object. The opening and closing tags end
    ''' with a line break, while the six value elements are written on a single line between them.
    ''' They use the same names WriteXml looks for, so the output can be read back.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mySchema) Then

            streamWriter.WriteLine("<Flare>")

            'VARIABLES************************************************** 

            'Variable FlarePresent---------------------------------- 
            Dim FlarePresentValue As String = _FlarePresent.WriteXml()
            ' An empty value still produces the element, as a self-closing tag. Any other text is
            ' placed between the tags exactly as returned, with no escaping added here.
            If FlarePresentValue = "" Then
                streamWriter.Write("<FlarePresent/>")                'empty tag
            Else
                streamWriter.Write("<FlarePresent>" & FlarePresentValue & "</FlarePresent>")
            End If

            'Variable FlareComponents---------------------------------- 
            Dim FlareComponentsValue As String = _FlareComponents.GetXmlText()
            ' FlareComponents takes its text from GetXmlText, FlarePresent from WriteXml, and the
            ' remaining four from ToXmlValue.
            If FlareComponentsValue = "" Then
                streamWriter.Write("<FlareComponents/>")                'empty tag
            Else
                streamWriter.Write("<FlareComponents>" & FlareComponentsValue & "</FlareComponents>")
            End If

            'Variable DegreeOfSaturation---------------------------------- 
            Dim DegreeOfSaturationValue As String = _DegreeOfSaturation.ToXmlValue()
            ' For example, a value of "0.85" is written as
            ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, and "" is written as
            ' <DegreeOfSaturation/>.
            If DegreeOfSaturationValue = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")                'empty tag
            Else
                streamWriter.Write("<DegreeOfSaturation>" & DegreeOfSaturationValue & "</DegreeOfSaturation>")
            End If

            'Variable MeanMaxQueue---------------------------------- 
            Dim MeanMaxQueueValue As String = _MeanMaxQueue.ToXmlValue()
            If MeanMaxQueueValue = "" Then
                streamWriter.Write("<MeanMaxQueue/>")                'empty tag
            Else
                streamWriter.Write("<MeanMaxQueue>" & MeanMaxQueueValue & "</MeanMaxQueue>")
            End If

            'Variable CalculatedCapacity---------------------------------- 
            Dim CalculatedCapacityValue As String = _CalculatedCapacity.ToXmlValue()
            If CalculatedCapacityValue = "" Then
                streamWriter.Write("<CalculatedCapacity/>")                'empty tag
            Else
                streamWriter.Write("<CalculatedCapacity>" & CalculatedCapacityValue & "</CalculatedCapacity>")
            End If

            'Variable PracticalReserveCapacity---------------------------------- 
            Dim PracticalReserveCapacityValue As String = _PracticalReserveCapacity.ToXmlValue()
            If PracticalReserveCapacityValue = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")                'empty tag
            Else
                streamWriter.Write("<PracticalReserveCapacity>" & PracticalReserveCapacityValue & "</PracticalReserveCapacity>")
            End If

            ' Closes the block opened above; both tags sit inside the permission check, so the
            ' element is written in full or not at all.
            streamWriter.WriteLine("</Flare>")
        End If

    End Sub

#End Region

#Region "Change Notification"
    ''' <summary>
    ''' Forwards each field's event unchanged. sender is still the field that changed, not this
    ''' object, so listeners can tell which value moved.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
#End Region

#Region "Implementation of IDisposable"

    ''' <summary>
    ''' Set by Dispose(Boolean) on every call, whether or not disposing is True.
    ''' </summary>
    Private _IsDisposed As Boolean 'for IDisposable

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            IsDisposed = _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Guarded by _IsDisposed, so a second call does nothing. With disposing True, each field is
    ''' disposed and then set to Nothing, which also detaches its WithEvents handler, and the parent
    ''' link is cleared. After that the value properties and Parent return Nothing. With disposing
    ''' False, only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean) 'for IDisposable

        If Not _IsDisposed Then 'not already been disposed
            If disposing Then

                'disposable member variables need explicit disposal.
                Me._FlarePresent.Dispose()
                Me._FlarePresent = Nothing

                Me._FlareComponents.Dispose()
                Me._FlareComponents = Nothing

                Me._DegreeOfSaturation.Dispose()
                Me._DegreeOfSaturation = Nothing

                Me._MeanMaxQueue.Dispose()
                Me._MeanMaxQueue = Nothing

                Me._CalculatedCapacity.Dispose()
                Me._CalculatedCapacity = Nothing

                Me._PracticalReserveCapacity.Dispose()
                Me._PracticalReserveCapacity = Nothing

                myParentResultsLink = Nothing

            End If

        End If
        _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Standard IDisposable pattern: once managed cleanup has run, the runtime is told no
        ' finalizer call is needed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
