Namespace DataEditorFields
    ''' <summary>
    ''' Field Style rule.
    ''' </summary>
    Friend Class ReportSection

        Public VisibleInReport As Boolean = True

        Public DefaultStyle As ReportVisibility = ReportVisibility.UseSetting

        Public Heading As String = ""

        Public Subheading As String = ""

        Public Notes As String = ""

        Public ShowHeading As Boolean = False

        Public ShowNotes As Boolean = False

        Public Hidden As Boolean = False

        Public _children As New List(Of ReportItem)

        ''' <summary>
        ''' AlwaysVisible and NeverVisible override the VisibleInReport field, and only UseSetting
        ''' defers to it. Any other ReportVisibility value returns False.
        ''' </summary>
        Public ReadOnly Property VisibleInReportBool As Boolean
            Get
                Select Case DefaultStyle
                    Case ReportVisibility.AlwaysVisible
                        Return True
                    Case ReportVisibility.NeverVisible
                        Return False
                    Case ReportVisibility.UseSetting
                        Return VisibleInReport
                End Select
            End Get
        End Property

    End Class
End Namespace
