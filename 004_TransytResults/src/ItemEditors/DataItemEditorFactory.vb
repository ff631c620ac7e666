' Picks the editor class for a data item by its runtime type. The checks run from top to bottom
' and the first match wins, so a type that also derives from an earlier-listed type gets that
' earlier editor; keep this in mind when adding or reordering entries. An item matching none of
' the types yields Nothing, which callers must handle.
Imports Framework.DataModel.Types

Namespace ItemEditors
Friend Class DataItemEditorFactory

    Public Shared Function Create(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As Core.IDataItem) As DataItemEditor

        If TypeOf dataItemIn Is MetaString Then Return New StringFieldEditor(dataFileIn, DirectCast(dataItemIn, MetaString))
        If TypeOf dataItemIn Is DataTypes.IntNode Then Return New IntegerFieldEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.IntNode))
        If TypeOf dataItemIn Is DataTypes.IntValueNode Then Return New IntegerItemEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.IntValueNode))
        If TypeOf dataItemIn Is DataTypes.DoubleField Then Return New DecimalFieldEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.DoubleField))
        If TypeOf dataItemIn Is DataTypes.BoolDataItem Then Return New BooleanFieldEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.BoolDataItem))
        If TypeOf dataItemIn Is DataTypes.TimestampDataItem Then Return New DateFieldEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.TimestampDataItem))
        If TypeOf dataItemIn Is DataTypes.DateTimeNode Then Return New TimeItemEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.DateTimeNode))
        If TypeOf dataItemIn Is DataTypes.InverseIntNode Then Return New MinuteItemEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.InverseIntNode))
        If TypeOf dataItemIn Is DataTypes.StringNodeBase Then Return New LookupFieldEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.StringNodeBase))
        If TypeOf dataItemIn Is MetaCSV Then Return New CsvFieldEditor(dataFileIn, DirectCast(dataItemIn, MetaCSV))

        ' Last.
        If TypeOf dataItemIn Is DataTypes.ColourDataItem Then Return New ColourItemEditor(dataFileIn, DirectCast(dataItemIn, DataTypes.ColourDataItem))

        ' Reached for any unsupported item type, and also for Nothing, since TypeOf is False for
        ' Nothing.
        Return Nothing

    End Function

End Class
End Namespace
