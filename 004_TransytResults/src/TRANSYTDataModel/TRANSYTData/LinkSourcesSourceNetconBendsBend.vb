' Holds one bend point of a link source's connector geometry: an integer Index and a Position
' vector, both created against child schema elements and owned by this object. A bend lives inside
' a LinkSourcesBendCollection. It gets its values in one of three ways: default initialisation,
' loading from an XML node through WriteXml, or copying another bend through Merge and AddChild.
' WriteText writes it back out as a Bend element. Change notifications from the two fields are
' forwarded upward through DataChangedEvent, and Dispose releases both fields and the parent
' reference.
Option Strict Off
Option Explicit On

Imports System.IO

Namespace TRANSYTDataModel.TRANSYTData
    Public Class LinkSourcesSourceNetconBendsBend
        Implements IDisposable
        Implements Core.IModelObject
        Implements Framework.DataModel.IHasIndex
        Implements Core.IMembershipItem
        Implements BendContracts.IIndexedBend
        Implements TRANSYTDataModel.TRANSYTData.IBend

        ''' <summary>
        ''' Raised with the original field as sender whenever Index or Position reports a change, so
        ''' listeners above can tell which value moved.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Private _Parent As TransytResults.LinkSourcesBendCollection
        Public ReadOnly Property Parent() As TransytResults.LinkSourcesBendCollection
            Get
                Return _Parent
            End Get
        End Property
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return m_IsInCollection
            End Get
            Set(ByVal value As Boolean)
                m_IsInCollection = value
            End Set
        End Property

        Private m_IsInCollection As Boolean = False

        Private WithEvents _AttIndex As DataTypes.ResultIntField
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _Position As Framework.DataModel.Types.MetaVector
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
            Get
                Return _Position
            End Get
        End Property


        Public Sub New(ByVal parentIn As TransytResults.LinkSourcesBendCollection)
            Me.New(parentIn, True)

        End Sub
        ''' <summary>
        ''' The parent's schema must already have a "Bend" child, because it is looked up before any
        ''' field is built. Passing False leaves both fields uninitialised, which is how the
        ''' collection builds a bend that WriteXml will then fill.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.LinkSourcesBendCollection, ByVal SetDefaults As Boolean)

            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Bend")

            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

            ' Each field gets its starting value from InitializeFieldValue only on this path;
            ' New(parent) always comes here, because it passes True.
            If SetDefaults Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)

            End If
        End Sub 'New

        ''' <summary>
        ''' Cloning constructor: it takes the schemas from the source item instead of looking them
        ''' up on the new parent, and it copies no values, so Merge follows it with AddChild to
        ''' bring the data across.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.LinkSourcesBendCollection, ByVal itemToClone As LinkSourcesSourceNetconBendsBend)

            _Parent = parentIn
            _Schema = itemToClone.Schema

            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)

        End Sub 'New

#Region "IDisposable Support"
        Private _IsDisposed As Boolean

        ' IDisposable
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' The two fields are released only on the first call with disposing True; the flag is set
        ''' afterwards in every case, so any later call does nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then

                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Position.Dispose()
                    _Position = Nothing

                    _Parent = Nothing

                End If


            End If
            _IsDisposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

#End Region

        ''' <summary>
        ''' Produces a copy parented to parent_primary, which must be a LinkSourcesBendCollection or
        ''' the CType throws. The cloning constructor builds empty fields with matching schemas, and
        ''' AddChild then copies Index and Position from this bend.
        ''' </summary>
        Public Function Merge(ByVal parent_primary As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            Dim clonedItem As LinkSourcesSourceNetconBendsBend = New LinkSourcesSourceNetconBendsBend(CType(parent_primary, TransytResults.LinkSourcesBendCollection), Me)
            clonedItem.AddChild(Me)

            Return clonedItem

        End Function

        ''' <summary>
        ''' Replaces this bend's two field values with those of o, which must be a bend of the same
        ''' type; no child list is involved.
        ''' </summary>
        Public Sub AddChild(ByVal o As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            Dim itemToCopy As LinkSourcesSourceNetconBendsBend = CType(o, LinkSourcesSourceNetconBendsBend)

            _AttIndex.CopyFrom(itemToCopy._AttIndex)
            _Position.CopyFrom(itemToCopy._Position)

        End Sub

        ''' <summary>
        ''' Loads values from xmlNode. The Index attribute and the Position child element are each
        ''' read only when present, so a missing one leaves that field as it was, which is
        ''' uninitialised when the bend was built with SetDefaults False.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim xmlAttribute As System.Xml.XmlNode

            xmlAttribute = xmlNode.SelectSingleNode("@Index")
            If Not xmlAttribute Is Nothing Then

                _AttIndex.LoadFromXml(xmlAttribute)

            End If

            Dim xmlElement As System.Xml.XmlNode
            xmlElement = xmlNode.SelectSingleNode("Position")
            If Not xmlElement Is Nothing Then
                _Position.LoadFromXml(xmlElement)
            End If

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText

            ' When the checker rejects this schema nothing is written, so the whole Bend element,
            ' Position included, is left out of the stream.
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
                streamWriter.Write("<Bend")

                streamWriter.Write(" Index=""")
                streamWriter.Write(_AttIndex.ToXmlValue())
                streamWriter.Write("""")

                streamWriter.WriteLine(">")

                Dim dataString As String

                dataString = _Position.SaveToXml()
                ' An empty saved Position is written as a self-closing <Position/>, so the element
                ' still appears even when it holds no data.
                If dataString = "" Then
                    streamWriter.Write("<Position/>")
                Else
                    streamWriter.Write("<Position>" & dataString & "</Position>")
                End If
                streamWriter.WriteLine("</Bend>")


            End If
        End Sub
        ''' <summary>
        ''' Both fields feed this one handler, so a change in either is relayed as a single event
        ''' type to whatever listens on this bend.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent

            RaiseEvent DataChangedEvent(sender, e)

        End Sub
    End Class
End Namespace
