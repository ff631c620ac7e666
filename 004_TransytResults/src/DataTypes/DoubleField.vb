Option Explicit On
Option Strict On

Imports Core
Imports SchemaModel

Namespace DataTypes
    ''' <summary>
    ''' A double value whose change notification compares formatted text rather than raw numbers.
    ''' Zero is saved as empty text.
    ''' </summary>
    Public Class DoubleField : Implements IDataItem

#Region "Declarations"
        ''' <summary>The DataChanged Event attached by the Display Layer</summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent
        Private _parent As IModelObject

        ''' <summary>The parent node of this Data Model element</summary>
        Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent
            Get
                Return _parent
            End Get
        End Property

        Private _schema As SchemaElement = Nothing

        ''' <summary>The Schema object which describes this Data Model Element</summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema
            Get
                Return _schema
            End Get
        End Property

        Private _value As Double

        ''' <summary>The Value stored within this Metadata Item</summary>
        Public Property Value() As Double
            Get
                Return _value
            End Get
            Set(ByVal value As Double)
                'Set the Value and potentially send a DataChanged Event to the Interface Screens
                If Not App.Serialization.XmlHelpers.UtilXmlIO.FormatForComparison(_value).Equals(App.Serialization.XmlHelpers.UtilXmlIO.FormatForComparison(value)) Then
                    ' Values that FormatForComparison renders the same raise no event, but the new
                    ' value is still stored exactly.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of Double)(_value, value))
                End If

                _value = value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaNameIn">This is a string of the child name of the above element i.e. the name of the class</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            _parent = parentIn
            _schema = Parent.Schema.Children(schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            _parent = parentIn
            _schema = schemaIn
        End Sub
#End Region

#Region "Dispose"
        ''' <summary>Disposes of This Data Model Branch Element deleting it from the Data Model</summary>
        Public Sub Dispose() Implements IDataItem.Dispose
            ' Only the parent link is cleared. Handlers attached to DataChangedEvent stay
            ' attached.
            _parent = Nothing
        End Sub
#End Region

#Region "Import Export"

        ''' <summary>Loads Data from the XmlNode</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub LoadFromXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml
            ' Loading writes the field directly, so no change event is raised.
            _value = App.Serialization.XmlHelpers.UtilXmlIO.ReadDouble(node)
        End Sub

        ''' <summary>Gives the value as it should be saved</summary>
        ''' <returns>The String Representation of the Xml Data which should be saved, empty for zero</returns>
        Public Function ToXmlValue() As String Implements IDataItem.GetXmlText
            Dim finalString As String
            ' This is an exact test, so a tiny non-zero value such as 1E-12 still goes through
            ' WriteDouble.
            If _value = 0 Then
                finalString = ""
            Else
                finalString = App.Serialization.XmlHelpers.UtilXmlIO.WriteDouble(_value)
            End If

            Return finalString
        End Function

        ''' <summary>A Function to copy the data from another equivalent object to this object.</summary>
        ''' <param name="source">The source object. This must be of the same Type as this object</param>
        Public Sub CopyFrom(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
            Dim dcv As DoubleField = DirectCast(source, DoubleField)
            ' Direct copy with no change event. Throws unless source is a DoubleField.
            _value = dcv._value
        End Sub

#End Region

    End Class

End Namespace
