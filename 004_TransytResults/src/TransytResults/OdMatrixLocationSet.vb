' Keeps a set of OD matrix locations plus one Netcon location as a node under an ODMatrix parent
' in the model hierarchy. Instances start with defaults, as an empty shell copied from another
' set, or empty and then filled from an XML node. Merge pairs the cloning constructor with
' AddChild so that each location is merged into the new owner. WriteText emits a Locations block
' only when the schema is permitted. Change events from either child are passed up unchanged.
Imports System.IO
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    Public Class OdMatrixLocationSet
        Implements IDisposable, IModelObject

        Public Sub New(ByVal parentIn As ODMatrix)
            ' Passing True means a set built this way starts with one default location.
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As ODMatrix, ByVal SetDefaults As Boolean)
            FIParent = parentIn
            FISchema = FIParent.Schema.Children("Locations")
            _Locations = New UniqueIdCollection(Of ODMatrixLocationsLocation)(Me, "Location")
            _Netcon = New NetconLocation(Me, SetDefaults)
            ' Without defaults the collection stays empty, which is what WriteXml relies on before
            ' it adds the locations read from XML.
            If SetDefaults Then
                _Locations.Add(New ODMatrixLocationsLocation(Me, SetDefaults))
            End If
        End Sub

        ''' <summary>
        ''' Only the schemas and the Netcon are taken from the source here; the location collection
        ''' starts empty until AddChild fills it, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As ODMatrix, ByVal itemToClone As OdMatrixLocationSet)
            FIParent = parentIn
            FISchema = itemToClone.Schema
            _Locations = New UniqueIdCollection(Of ODMatrixLocationsLocation)(Me, itemToClone._Locations.Schema)
            _Netcon = New NetconLocation(Me, itemToClone._Netcon)
        End Sub

        Public ReadOnly Property Parent As ODMatrix
            Get
                Return FIParent
            End Get
        End Property

        ''' <summary>
        ''' The hierarchy sees the parent as IModelObject, while the public Parent property returns
        ''' the typed ODMatrix.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return FIParent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return FISchema
            End Get
        End Property

        Private WithEvents _Locations As UniqueIdCollection(Of ODMatrixLocationsLocation)
        <CollectionItem(True, True)>
        Public ReadOnly Property Locations As IUniqueIndexed(Of ODMatrixLocationsLocation)
            Get
                Return _Locations
            End Get
        End Property

        Private WithEvents _Netcon As NetconLocation
        <CollectionItem(True, False)>
        Public ReadOnly Property Netcon() As NetconLocation
            Get
                Return _Netcon
            End Get
        End Property

        Private disposedValue As Boolean ' To detect redundant calls

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag is set even when disposing is False, so a second call does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Children are disposed before the collection is cleared and dropped, and the
                    ' parent link is released last.
                    For Each LChild As ODMatrixLocationsLocation In _Locations
                        LChild.Dispose()
                    Next
                    _Locations.Clear()
                    _Locations = Nothing
                    _Netcon.Dispose()
                    _Netcon = Nothing
                    FIParent = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As ODMatrix = DirectCast(parentItem, ODMatrix)
            ' The shell gets the new parent and this set's schema, then AddChild copies this set's
            ' contents into it.
            Dim retVal As New OdMatrixLocationSet(newParent, Me)
            retVal.AddChild(Me)
            Return retVal
        End Function

        Private FIParent As ODMatrix
        Private ReadOnly FISchema As SchemaElement

        Public Sub AddChild(itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim itemToClone As OdMatrixLocationSet = DirectCast(itemIn, OdMatrixLocationSet)
            ' Clearing first means existing locations, such as the default one, are replaced
            ' rather than appended to. Each copy is merged with Me as its parent.
            _Locations.Clear()
            For Each LChild As ODMatrixLocationsLocation In itemToClone._Locations
                _Locations.Add(CType(LChild.Merge(Me), ODMatrixLocationsLocation))
            Next
            _Netcon.AddChild(itemToClone._Netcon)
        End Sub

        Public Sub WriteXml(xmlIn As Xml.XmlNode) Implements IModelObject.WriteXml
            ' Locations are rebuilt from the XML node's Location elements. Each one is created
            ' without defaults so that the XML supplies its values. The Netcon is overwritten only
            ' if a Netcon element exists and otherwise keeps its current values.
            _Locations.Clear()
            Dim NewItem As Xml.XmlNode
            For Each ItemNode As Xml.XmlNode In xmlIn.SelectNodes("Location")
                Dim NewLocationsLocation As New ODMatrixLocationsLocation(Me, False)
                NewLocationsLocation.WriteXml(ItemNode)
                _Locations.Add(NewLocationsLocation)
            Next
            NewItem = xmlIn.SelectSingleNode("Netcon")
            If NewItem IsNot Nothing Then
                _Netcon.WriteXml(NewItem)
            End If
        End Sub

        Public Sub WriteText(swOut As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing is written, not even the enclosing tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, FISchema) Then
                swOut.WriteLine("<Locations>")
                For Each LChild As ODMatrixLocationsLocation In _Locations
                    LChild.WriteText(swOut)
                Next
                _Netcon.WriteText(swOut)
                swOut.WriteLine("</Locations>")
            End If
        End Sub

        ''' <summary>
        ''' Caller is forwarded unchanged, so listeners see the child where the change began.
        ''' </summary>
        Private Sub OnChildDataChanged(Caller As IHierarchyNode, e As IDataChangeArgs) Handles _Locations.DataChangedEvent, _Netcon.DataChangedEvent
            RaiseEvent DataChangedEvent(Caller, e)
        End Sub

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    End Class
End Namespace
