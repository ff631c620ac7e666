' Holds a single Position vector for one Netcon entry beneath an assignment-matrix location, and
' takes its schema from that parent's "Netcon" child. Reading comes from an XML node through
' WriteXml, while WriteText emits a "Netcon" element holding a "Position" child. Merge builds an
' empty copy under a new parent, then calls AddChild to copy the vector's values into it. Change
' notifications raised by the vector are passed on through this object's own DataChangedEvent.
Option Strict Off
Option Explicit On


Imports Core
Imports Utilities
Imports SchemaModel

Namespace TransytResults
'''<summary>ASSIGNMENT_MATRIX_LOCATIONS_TYPE Netcon element</summary>
Public Class NetconPositionItem
    Implements Core.IModelObject, INetconItem, IDisposable

#Region "Generated Code"

	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	'Reference to containing class
	Private _parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation

	Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation
		Get
			Return _parent
		End Get
	End Property

	Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _parent
		End Get
	End Property

	'Schema
	Private ReadOnly _schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _schema
		End Get
	End Property

	'Data Members
#Region "Data Member:Position"
	Private WithEvents _Position As Framework.DataModel.Types.MetaVector

	<Core.CollectionItemAttribute(True, False)> _
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements INetconItem.Position
		Get
			Return _Position
		End Get
	End Property
#End Region

	''' <summary>
	''' Passes SetDefaults as True, so the Position vector gets its initial field value.
	''' </summary>
	Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation, _
                            ByVal SetDefaults As Boolean)

		MyBase.New()
        _parent = parentIn

        ' The parent must already be set, because the schema is looked up by the child name
        ' "Netcon" on the parent's schema.
        _schema = _parent.Schema.Children("Netcon")

        'Initialise data members
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

        'Set defaults
        If SetDefaults Then

            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)

        End If

    End Sub

    'clone
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation, _
                   ByVal itemToClone As NetconPositionItem)
        ' Builds a new vector that uses the source item's schema but copies no values, so callers
        ' such as Merge must follow it with AddChild to copy the data.
        MyBase.New()
        _parent = parentIn
        _schema = itemToClone.Schema

        'clone members
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)


    End Sub

    Private _disposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' _disposed becomes True even when disposing is False, but the vector and the parent reference
    ''' are released only when disposing is True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _Position.Dispose()
                _Position = Nothing
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Throws if parentIn is not an AssignmentMatrixLocationsLocation. The returned item is new,
    ''' and this item is left in place.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

        Dim pmatrx As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation = _
      DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)
        Dim celln As NetconPositionItem = New NetconPositionItem(pmatrx, Me)
        celln.AddChild(Me)
        Return celln
    End Function

    ''' <summary>
    ''' The cast throws for any source that is not a NetconPositionItem. Only the Position values
    ''' are copied.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceItem As NetconPositionItem = DirectCast(source, NetconPositionItem)
        Me._Position.CopyFrom(sourceItem._Position)
    End Sub

    'parse
    Public Sub WriteXml(ByVal xmlNodeThis As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml


        ' A missing "Position" child leaves the current vector unchanged.
        Dim nodeTmp As System.Xml.XmlNode = xmlNodeThis.SelectSingleNode("Position")

        If Not nodeTmp Is Nothing Then
            _Position.LoadFromXml(nodeTmp)
        End If

    End Sub

    Public Sub WriteText(ByVal sw As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' Nothing is written when the schema is not permitted for this item.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then

            sw.WriteLine("<Netcon>")

            Dim temp As String = Me._Position.SaveToXml()

            ' An empty serialised vector becomes a self-closing "Position" tag. Position is
            ' written without a line break, so "</Netcon>" follows it on the same line.
            If temp = "" Then
                sw.Write("<Position/>")
            Else
                sw.Write("<Position>" & temp & "</Position>")
            End If

            sw.WriteLine("</Netcon>")

        End If

    End Sub

    ''' <summary>
    ''' Forwards the vector's sender rather than Me, so listeners see the vector itself as the
    ''' changed node.
    ''' </summary>
    Private Sub Position_DataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region
End Class

End Namespace
