' Holds the advanced exit-link flow settings as a single detectors value of type MetaCSV, under
' the parent's "Advanced" schema child. The constructors build that field and can initialize it.
' Merge makes a copy in two steps: the cloning constructor creates an empty field with the same
' schema, then AddChild copies the value. WriteXml loads the detector value from a "Detectors"
' child node, and WriteText emits it inside an <Advanced> element when PermittedTrafficChecker
' allows the schema. Change events from the field are re-raised as this object's DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Took the shortcut and made Advanced an MetaCSV
''' </summary>
Public Class ExitLinkFlowsAdvanced
    Implements IDisposable
    Implements IModelObject
    Implements IAdvancedSettings

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private mParent As ExitLinkDetail

    Public ReadOnly Property Parent As ExitLinkDetail
        Get
            Return mParent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return mSchema
        End Get
    End Property

    Private ReadOnly mSchema As SchemaElement

    Private mbIsDisposed As Boolean

    ''' <summary>
    ''' Initializes the field by default, so New(parent) behaves the same as New(parent, True).
    ''' </summary>
    Public Sub New(parentIn As ExitLinkDetail)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once. With SetDefaults False the
    ''' detectors field keeps whatever state its own constructor gives it.
    ''' </summary>
    Public Sub New(parentIn As ExitLinkDetail, SetDefaults As Boolean)
        mParent = parentIn
        mSchema = mParent.Schema.Children("Advanced")

        _Detectors = New MetaCSV(Me, "Detectors")


        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Detectors)

        End If


    End Sub

    ''' <summary>
    ''' Builds an empty shell that shares itemToClone's schemas but copies no detector value, which
    ''' is why Merge follows it with AddChild. parentIn is only stored, so Nothing is accepted.
    ''' </summary>
    Public Sub New(parentIn As ExitLinkDetail, itemToClone As ExitLinkFlowsAdvanced)
        mParent = parentIn
        mSchema = itemToClone.Schema
        _Detectors = New MetaCSV(Me, itemToClone.Detectors.Schema)


    End Sub


    ''' <summary>
    ''' True if the object has been disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mbIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Dispose the object.
    ''' </summary>
    ''' <param name="disposing">True if explicitly being disposed.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeat calls do nothing beyond setting it again. After disposal,
        ' Detectors and Parent return Nothing, so members that use them fail.
        If Not mbIsDisposed Then
            If disposing Then
                _Detectors.Dispose()
                ' Setting the WithEvents field to Nothing also detaches OnChildDataChanged from
                ' the disposed MetaCSV.
                _Detectors = Nothing
                mParent = Nothing

            End If
        End If

        mbIsDisposed = True
    End Sub

    ''' <summary>
    ''' Dispose the object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Create a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>A new object that is a copy of this instance.</returns>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Throws InvalidCastException unless parentIn is an ExitLinkDetail or Nothing. The copy
        ' belongs to that parent, not to this object's parent.
        Dim typedParent As ExitLinkDetail = DirectCast(parentIn, ExitLinkDetail)
        Dim newObject As New ExitLinkFlowsAdvanced(typedParent, Me)
        ' The order matters: the cloning constructor only creates the field, and AddChild then
        ' copies the detector value from this instance.
        newObject.AddChild(Me)

        Return newObject
    End Function

    ''' <summary>
    ''' Copy all properties from another instance of the object.
    ''' </summary>
    ''' <param name="objectToCopy">The object to copy from.</param>
    Public Sub AddChild(objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' Throws InvalidCastException if objectToCopy is not an ExitLinkFlowsAdvanced.
        Dim typedObjectToCopy As ExitLinkFlowsAdvanced = DirectCast(objectToCopy, ExitLinkFlowsAdvanced)

        ' Copies into the existing field, so the target keeps its own MetaCSV instance and its
        ' event wiring.
        Detectors.CopyFrom(typedObjectToCopy.Detectors)

    End Sub

    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        ' Loads rather than writes: a missing "Detectors" node leaves the current value unchanged.
        Dim detectorsNode As XmlNode = xmlNode.SelectSingleNode("Detectors")
        If detectorsNode IsNot Nothing Then
            Detectors.ReadXml(detectorsNode)
        End If


    End Sub

    Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written at all, not even an empty
        ' <Advanced> element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
            streamWriter.WriteLine("<Advanced>")
            Dim dataText As String
            dataText = Detectors.WriteXml()
            ' An empty value becomes a self-closing tag. For example, "" gives "<Detectors/>" and
            ' "abc" gives "<Detectors>abc</Detectors>"; the text goes in as returned, with no
            ' escaping here.
            If dataText = "" Then
                streamWriter.Write("<Detectors/>")
            Else
                streamWriter.Write("<Detectors>" + dataText + "</Detectors>")
            End If
            streamWriter.WriteLine("</Advanced>")
        End If

    End Sub

    ''' <summary>
    ''' Passes the child's event up unchanged with the child as sender, so listeners on this object
    ''' can see which field changed.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Detectors.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#Region "Parameters"

    Private WithEvents _Detectors As MetaCSV

    <CollectionItem(True, False)> _
    Public ReadOnly Property Detectors() As MetaCSV
        Get
            Return _Detectors
        End Get
    End Property

#End Region


End Class
End Namespace
