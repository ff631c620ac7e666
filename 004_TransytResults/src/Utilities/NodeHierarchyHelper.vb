' Walks a node hierarchy through Parent links. It finds the nearest node of a given type, checks
' whether one node lies under another or is still connected to the data file's root, and picks a
' keyed common ancestor of two nodes. InitializeFieldValue is separate from the rest and fills one
' field with its default according to its runtime type.
Namespace Utilities
Friend Class NodeHierarchyHelper

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' A node that is already an IModelObject is tested itself before its parents, so it is
    ''' returned when it is already a T. Only a node that is not a model object starts from its
    ''' parent. node must not be Nothing, because its Parent is then read.
    ''' </summary>
    Public Function FindAncestorByType(Of T As Core.IModelObject)(ByVal node As Core.IHierarchyNode) As T
        If Not TypeOf node Is Core.IModelObject Then
            node = node.Parent
        End If
        While Not node Is Nothing
            If TypeOf node Is T Then
                Return DirectCast(node, T)
            End If
            node = node.Parent
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing start, or when no node up the chain is a T.
    ''' </summary>
    Public Function FindAncestorOrSelfByType(Of T As Core.IModelObject)(ByVal node As Core.IModelObject) As T
        While Not node Is Nothing
            If TypeOf node Is T Then
                Return DirectCast(node, T)
            End If
            node = node.Parent
        End While
        Return Nothing
    End Function

    Public Function FindInsertionPoint(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal schemaLoader As SchemaModel.SchemaLoader, ByVal sourceNode As Core.IModelObject, ByVal targetNode As Core.IModelObject, Optional ByVal requireKey As Boolean = True) As Core.IModelObject
        If sourceNode Is Nothing Or targetNode Is Nothing Then
            Return Nothing
        End If
        Dim result As Core.IModelObject = Nothing
        Dim source As Core.IModelObject = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(sourceNode))
        Dim candidate As Core.IModelObject = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(targetNode))
        Do
            If Me.IsDescendantOf(source, candidate) Then
                Dim schema As SchemaModel.SchemaElement = candidate.Schema
                If Not requireKey OrElse Not schema.ChildUniqueId Is Nothing OrElse Not DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(candidate, "@Index") Is Nothing Then
                    result = candidate
                    Exit Do
                End If
            End If
            candidate = candidate.Parent
        Loop While Not candidate Is Nothing
        Return result
    End Function

    ''' <summary>
    ''' True when node, or any node reached through its Parent links, Equals ancestor, so a node
    ''' counts as its own descendant.
    ''' </summary>
    Public Function IsDescendantOf(ByVal node As Core.IModelObject, ByVal ancestor As Core.IModelObject) As Boolean
        If node Is Nothing Then
            Return False
        End If
        If node.Equals(ancestor) Then
            Return True
        End If
        Return Me.IsDescendantOf(node.Parent, ancestor)
    End Function

    ''' <summary>
    ''' A Nothing field counts as outside; otherwise the answer is the one for its parent.
    ''' </summary>
    Public Function IsOutsideDataRoot(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal field As Core.IXmlTextSerializable) As Boolean
        If field Is Nothing Then
            Return True
        End If
        Return Me.IsDetachedFromRoot(dataFile, field.Parent)
    End Function

    ''' <summary>
    ''' A node is detached when any node on the way up is a membership item that is not in a
    ''' collection, or when the topmost node is not dataFile.Data itself. A Nothing node also counts
    ''' as detached.
    ''' </summary>
    Public Function IsDetachedFromRoot(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As Core.IModelObject) As Boolean
        If node Is Nothing Then
            Return True
        End If
        If TypeOf node Is Core.IMembershipItem AndAlso Not DirectCast(node, Core.IMembershipItem).IsInCollection Then
            Return True
        End If
        If node.Parent Is Nothing Then
            If node.Equals(dataFile.Data) Then
                Return False
            End If
            Return True
        End If
        Return Me.IsDetachedFromRoot(dataFile, node.Parent)
    End Function

    ''' <summary>
    ''' Dispatches on runtime type, and the first matching branch wins, so a type that matches more
    ''' than one listed type takes the earlier test. A Nothing field fails both TypeOf tests and
    ''' reaches the final throw, as does any unlisted type.
    ''' </summary>
    Public Sub InitializeFieldValue(ByVal field As Core.IXmlTextSerializable)
        If TypeOf field Is Core.IAttributeValue Then
            Dim attribute As Core.IAttributeValue = DirectCast(field, Core.IAttributeValue)
            Dim defaultText As String = App.Serialization.XmlHelpers.UtilXml.GetDefaultForItem(attribute)
            ' A ResultIntField takes the 1-based position of its parent among the grandparent's
            ' children with the same schema name, so the third such sibling gets 3. If the parent
            ' is not found among them, the count plus one is used.
            If TypeOf field Is DataTypes.ResultIntField Then
                Dim siblings As ICollection(Of Core.IHierarchyNode) = DataModelUtilities.UtilDataModelXPathHelper.SelectItems(field.Parent.Parent, field.Parent.Schema.Name)
                Dim position As Integer = 1
                For Each sibling As Core.IHierarchyNode In siblings
                    If sibling.Equals(field.Parent) Then
                        Exit For
                    Else
                        position += 1
                    End If
                Next
                DirectCast(attribute, DataTypes.ResultIntField).Value = position
            ElseIf TypeOf field Is DataTypes.ReportedIntField Then
                ' CInt throws when the default text is not numeric.
                DirectCast(attribute, DataTypes.ReportedIntField).Value = CInt(defaultText)
            ElseIf TypeOf field Is DataTypes.IntValueField Then
                DirectCast(attribute, DataTypes.IntValueField).Value = CInt(defaultText)
            ElseIf TypeOf field Is DataTypes.StringDataItem Then
                DirectCast(attribute, DataTypes.StringDataItem).Value = defaultText
            Else
                Throw New Exception("Unsupported Type!")
            End If
        ElseIf TypeOf field Is Core.IXmlTextSerializable Then
            Dim xmlField As Core.IXmlTextSerializable = field
            If TypeOf field Is DataTypes.ColourDataItem Then
                DirectCast(field, DataTypes.ColourDataItem).Value = App.Serialization.XmlHelpers.UtilXml.GetDefaultPoint(field.Schema)
            ElseIf TypeOf field Is Framework.DataModel.Types.MetaVector Then
                DirectCast(field, Framework.DataModel.Types.MetaVector).Value = New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 0.0)
            Else
                ' The remaining types share one text from GetIdValue, which each branch parses
                ' with UtilXmlIO to suit the field's type.
                Dim text As String = App.Serialization.XmlHelpers.UtilXml.GetIdValue(xmlField)
                If TypeOf field Is Framework.DataModel.Types.MetaUniqueID Then
                    DirectCast(field, Framework.DataModel.Types.MetaUniqueID).Value = text
                ElseIf TypeOf field Is Framework.DataModel.Types.MetaString Then
                    DirectCast(field, Framework.DataModel.Types.MetaString).Value = text
                ElseIf TypeOf field Is DataTypes.IntNode Then
                    DirectCast(field, DataTypes.IntNode).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(text)
                ElseIf TypeOf field Is DataTypes.IntValueNode Then
                    DirectCast(field, DataTypes.IntValueNode).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(text)
                ElseIf TypeOf field Is DataTypes.DoubleField Then
                    DirectCast(field, DataTypes.DoubleField).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(text)
                ElseIf TypeOf field Is DataTypes.BoolDataItem Then
                    DirectCast(field, DataTypes.BoolDataItem).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseBoolean(text)
                ElseIf TypeOf field Is DataTypes.TimestampDataItem Then
                    DirectCast(field, DataTypes.TimestampDataItem).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDateTime(text)
                ElseIf TypeOf field Is DataTypes.DateTimeDataItem Then
                    DirectCast(field, DataTypes.DateTimeDataItem).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDateTime(text)
                ElseIf TypeOf field Is DataTypes.StringNodeBase Then
                    DirectCast(field, DataTypes.StringNodeBase).Value = text
                ElseIf TypeOf field Is Framework.DataModel.Types.MetaCSV Then
                    DirectCast(field, Framework.DataModel.Types.MetaCSV).Value = text
                ElseIf TypeOf field Is DataTypes.DateTimeNode Then
                    DirectCast(field, DataTypes.DateTimeNode).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDateTime(text)
                ElseIf TypeOf field Is DataTypes.InverseIntNode Then
                    DirectCast(field, DataTypes.InverseIntNode).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(text)
                Else
                    Throw New Exception("Unsupported Type!")
                End If
            End If
        Else
            Throw New Exception("Unsupported Type!")
        End If
    End Sub

End Class
End Namespace
