' Describes one grid column, either a plain titled column or one tied to a schema element and an
' XPath; the grid column itself is attached later. UniqueID prefers the schema element's Lookup
' and falls back to the title.
Namespace GridControls
    Public Class SchemaColumn
        Public ReadOnly _schema As SchemaModel.SchemaElement
        Public ReadOnly _xPath As String = ""
        Public ReadOnly _title As String
        Public _column As DataGridViewColumn = Nothing

        Public ReadOnly Property UniqueID As String
            Get
                If (Not Me._schema Is Nothing) Then
                    Return Me._schema.Lookup
                End If
                Return Me._title
            End Get
        End Property

        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal titleIn As String)
            Me._title = titleIn
        End Sub

        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal xschemaIn As SchemaModel.SchemaElement, ByVal xpathIn As String, ByVal titleIn As String)
            Me._schema = xschemaIn
            Me._xPath = xpathIn
            Me._title = titleIn
            ' The display state is built from the schema element even when a title is supplied,
            ' but it is used only when the title is empty.
            Dim state As DataEditorFields.FieldDisplayState = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFileIn, xschemaIn)
            ' In VB, Nothing compares equal to "", so the three-argument constructor, which passes
            ' Nothing, always gets a derived title. A display name "Flow" with the value "veh/h"
            ' gives "Flow (veh/h)"; an empty value leaves just the name.
            If (Me._title = "") Then
                Me._title = state.DisplayName
                If (state.Value.Length > 0) Then
                    Me._title = String.Format("{0} ({1})", Me._title, state.Value)
                End If
            End If
        End Sub

        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal xschemaIn As SchemaModel.SchemaElement, ByVal xpathIn As String)
            Me.New(dataFileIn, xschemaIn, xpathIn, Nothing)
        End Sub
    End Class
End Namespace
