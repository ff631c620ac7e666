Namespace DataEditorFields
    ''' <summary>
    ''' Field Style rule.
    ''' </summary>
    Friend Class ReportSection

        Public VisibleInReport As Boolean = True

        Public DefaultStyle As Sign2 = Sign2.UseSetting

        Public Heading As String = ""

        Public Subheading As String = ""

        Public Notes As String = ""

        Public ShowHeading As Boolean = False

        Public ShowNotes As Boolean = False

        Public Hidden As Boolean = False

        Public _children As New List(Of ReportItem)

        ''' <summary>
        ''' AlwaysVisible and NeverVisible override the VisibleInReport field, and only UseSetting
        ''' defers to it. Any other Sign2 value returns False.
        ''' </summary>
        Public ReadOnly Property VisibleInReportBool As Boolean
            Get
                Select Case DefaultStyle
                    Case Sign2.AlwaysVisible
                        Return True
                    Case Sign2.NeverVisible
                        Return False
                    Case Sign2.UseSetting
                        Return VisibleInReport
                End Select
            End Get
        End Property

    End Class
End Namespace
