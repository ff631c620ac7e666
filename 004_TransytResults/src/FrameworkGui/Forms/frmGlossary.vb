' Shows glossary information for whichever data item is active in the data file, as HTML in
' WebBrowser1 inside an MDI child window. Each change of active field runs OnActiveFieldChanged.
' It first writes a description page built from the item's schema and editor in UpdateGuiInternal.
' DisplayGlossaryTopic then reads that page back, appends the matching sections cut from the
' glossary text and rewrites the whole document, and the TrackBar1 zoom is applied last. The lock
' link freezes the shown item, and a short timer hands focus back to the control that caused the
' change.
Imports System.Drawing.Color
Imports Localisation
Imports System.Xml
Imports Core
Imports ItemEditors
Imports Utilities
Imports App.Common
Imports App.FileLoading
Imports Animation

Namespace FrameworkGui.Forms
Friend Class frmGlossary
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' While True, OnActiveFieldChanged returns at once; LinkLabel1 toggles it.
    ''' </summary>
    Private isLocked As Boolean = False
    ''' <summary>
    ''' Whole glossary text, searched by DisplayGlossaryTopic for '#glossarytopic:...#' and
    ''' '#endglossarytopic#' markers; set only by the data file constructor.
    ''' </summary>
    Private glossaryText As String
    Private focusForm As Form

    ''' <summary>
    ''' One-shot timer: OnActiveFieldChanged enables it and its first tick disables it again.
    ''' </summary>
    Private WithEvents _timer As New Timer
    ''' <summary>
    ''' Field last drawn; a call for the same field returns early, so repeated refreshes don't
    ''' rewrite the browser.
    ''' </summary>
    Private lastDataField As IDataItem
    ''' <summary>
    ''' Control to refocus on the next timer tick.
    ''' </summary>
    Private focusControl As Windows.Forms.Control

    ''' <summary>
    ''' Only builds the designer controls; glossaryText stays Nothing and no content is written.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)

        glossaryText = AppHost.ElvitroApplication.GlossaryFile

        'Call to update the user interface (UI) if the user has changed language
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, components)

        Dim message As String = Translator.Translate("The Glossary Screen shows information about the currently selected data item.  Whilst the Glossary Screen is displayed, you can view information about any data item by simply clicking on it in the Data Editor or any other data entry screen.")
        ' The hint goes through ShowOrRecallResult under the key
        ' 'datagrid_follow_dataeditor_mode'; its result is not read, and the box is disposed
        ' straight away.
        Dim sdb As New frmSuppressableDialogueBox("datagrid_follow_dataeditor_mode", message, "", True, DialogResult.None, False, False)
        sdb.ShowOrRecallResult()
        sdb.Dispose()

        ' Draws the item active at opening. lastDataField starts as Nothing, so if no item is
        ' active both sides of the check in OnActiveFieldChanged are Nothing and nothing is
        ' written.
        Call RefreshContent()

    End Sub

    Protected Overrides Sub OnRelease()
    End Sub

#Region "Copy and print options"

    Public Overrides ReadOnly Property CanCopy() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The browser's SelectAll, Copy and Unselect commands put the whole page on the clipboard and
    ''' clear the selection; the returned string is always empty, so the content reaches callers
    ''' only through the clipboard.
    ''' </summary>
    Public Overrides Function CopyData(Optional ByVal copyAll As Boolean = False) As String

        WebBrowser1.Document?.ExecCommand("SelectAll", False, Nothing)
        WebBrowser1.Document?.ExecCommand("Copy", False, Nothing)
        WebBrowser1.Document?.ExecCommand("Unselect", False, Nothing)
        Return ""


    End Function

    Public Overrides ReadOnly Property CanPrint() As Boolean
        Get
            Return True


        End Get
    End Property

    Public Overrides ReadOnly Property CanPrintPreview() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Print()

        ' With showUI True the browser shows its print dialogue; nothing happens while there is no
        ' document.
        WebBrowser1.Document?.ExecCommand("Print", True, Nothing)

    End Sub

    Public Overrides Sub PrintPreview()
    End Sub

#End Region


    Public Sub RefreshContent()
        ' Passing Nothing means no control is refocused afterwards.
        OnActiveFieldChanged(Nothing)
    End Sub

    ''' <summary>
    ''' Despite its name, runs on every TrackBar1 scroll and reapplies the zoom to the page already
    ''' shown.
    ''' </summary>
    Private Sub Lock_Unlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        Call UpdateZoom()
    End Sub

    Private Sub UpdateZoom()
        Try
            ' The TrackBar range is 60 to 150, so a value of 120 writes "zoom:120%". Errors are
            ' ignored, for example when there is no body yet.
            WebBrowser1.Document.Body.Style = "zoom:" & TrackBar1.Value & "%"
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Order matters: UpdateGuiInternal writes the item page, DisplayGlossaryTopic reads that page
    ''' back and extends it, and UpdateZoom styles the final body, so the zoom has to come last.
    ''' </summary>
    Protected Overrides Sub OnActiveFieldChanged(ByVal ctl As Object)
        Static inUpdate As Boolean

        ' The active field is not recorded while the window is locked. Unlocking therefore shows
        ' the item that is active at that time.
        If isLocked = True Then

            Exit Sub
        End If

        ' The same field as last time, including Nothing followed by Nothing, leaves nothing to
        ' redraw.
        If lastDataField Is dataFile.SelectedItems.ActiveDataField Then
            Exit Sub
        End If
        lastDataField = dataFile.SelectedItems.ActiveDataField

        ' The static flag, shared by all calls, blocks re-entry, which can happen because
        ' DisplayGlossaryTopic pumps messages with Application.DoEvents while the page loads.
        If inUpdate Then Exit Sub
        inUpdate = True

        Call UpdateGuiInternal()
        Call DisplayGlossaryTopic()
        Call UpdateZoom()

        ' Only Controls are refocused: the lock link passes the form itself, while RefreshContent
        ' passes Nothing.
        If TypeOf (ctl) Is Windows.Forms.Control Then
            focusControl = ctl
            ' Focus comes back 100 ms later from the timer tick rather than here, once the browser
            ' has been rewritten.
            _timer.Enabled = True
            _timer.Interval = 100
        End If

        inUpdate = False
    End Sub

    Private Sub _timer_Tick() Handles _timer.Tick
        ' Disabled first so each enable gives exactly one focus call.
        Me._timer.Enabled = False

        If Not (focusControl Is Nothing) Then
            focusControl.Focus()
            focusForm = Nothing
        End If

    End Sub

    Protected Overrides Sub OnRefresh(ByVal updateFromEnterKey As Boolean, ByVal ctl As Object)
        OnActiveFieldChanged(ctl)
    End Sub

    ''' <summary>
    ''' The topic name comes from the 'b:glossarytopic' attribute of the field's schema node; when
    ''' that attribute is absent, an empty topic name is searched for.
    ''' </summary>
    Private Sub DisplayGlossaryTopic()

        Dim sf As IDataItem
        sf = dataFile.SelectedItems.ActiveDataField
        If sf Is Nothing Then Return

        Dim xmlnodeIn As XmlAttribute
        xmlnodeIn = sf.Schema.SchemaNode.Attributes("b:glossarytopic")
        If xmlnodeIn Is Nothing Then
            DisplayGlossaryTopic("")
        Else
            DisplayGlossaryTopic(xmlnodeIn.Value)
        End If

    End Sub

    ''' <summary>
    ''' Must run after UpdateGuiInternal. It takes the page already in the browser, cuts it before
    ''' its first '&lt;/BODY&gt;' so new content lands inside the body, appends every matching
    ''' glossary section, then rewrites the document with a VML-enabled head and closing tags.
    ''' </summary>
    Private Sub DisplayGlossaryTopic(ByVal topicname As String)

        Dim s As String = ""
        s = WebBrowser1.DocumentText
        Dim bodyEnd As Integer = InStr(s, "</BODY>")
        If bodyEnd > 0 Then s = Mid(s, 1, bodyEnd - 1)

        s = s + "<HR>"
        s = s + "<DIV  style='font-family:Verdana;font-size:8pt;'> "

        Dim fDrivingSide As Boolean = Me.dataFile.DrivingSide() = YesNoChoice.Yes

        Dim imageroot As String
        imageroot = "file://" + My.Application.Info.DirectoryPath + "/resources/GlossaryImages"

        Dim imagePath As String = ""

        Dim i As Integer
        Dim loopT As Integer

        Dim idx As String = ""
        Dim drivingsideClause As String = ""

        Dim loopL As Integer
        Dim loopD As Integer

        'Outer loop runs over the numbered topic sections, inner loop over the general and the driving side specific topics
        For loopL = 0 To 3
            For loopD = 0 To 1

                ' loopD 0 adds no prefix; loopD 1 adds 'Right_' when DrivingSide is Yes and
                ' 'Left_' otherwise.
                If loopD = 0 Then
                    drivingsideClause = ""
                ElseIf fDrivingSide = True Then
                    drivingsideClause = "Right_"
                Else
                    drivingsideClause = "Left_"
                End If

                ' The section suffix is empty for loopL 0, then 1 to 3.
                If loopL = 0 Then
                    idx = ""
                Else
                    idx = loopL
                End If

                i = 1
                Do
                    loopT = -1
                    ' With topic 'Flow', loopL 2 and right-hand driving, the marker searched for
                    ' is '#glossarytopic:Right_Flow2#'.
                    i = InStr(i, glossaryText, "#glossarytopic:" + drivingsideClause + topicname + idx + "#")
                    If i > 0 Then
                        ' loopT is the end marker position. The next search resumes from i inside
                        ' this section, so repeated sections with the same marker are appended in
                        ' file order.
                        loopT = InStr(i, glossaryText, "#endglossarytopic#")
                        If loopT > 0 Then

                            ' Jumps past the '#' closing the start marker plus seven characters,
                            ' the length of '</span>', which the code takes to follow the marker.
                            ' The text is then cut up to the end marker, and a '</span>' is
                            ' appended to close it.
                            i = InStr(i + 1, glossaryText, "#") + 1 + Len("</span>")

                            s = s + Mid(glossaryText, i, loopT - i) + "</span>"

                            'check if this topic contains a image

                            Dim iSRC_start As Integer = InStr(i, glossaryText, "src=""")
                            If iSRC_start > 0 Then

                                Dim iSRC_Path_end As Integer = InStr(iSRC_start + 5, glossaryText, """")

                                If iSRC_Path_end > 0 Then
                                    ' Backs up from the closing quote to the last '/', so
                                    ' imagePath is the folder part only. For example,
                                    ' src="img/pics/a.png" gives 'img/pics', and every copy of it
                                    ' in s becomes imageroot, leaving imageroot followed by
                                    ' '/a.png'.
                                    iSRC_Path_end = InStrRev(glossaryText, "/", iSRC_Path_end)
                                    imagePath = Mid(glossaryText, iSRC_start + 5, iSRC_Path_end - iSRC_start - 5)

                                    s = Replace(s, imagePath, imageroot)

                                End If
                            End If

                        End If
                    End If
                Loop Until i = 0 Or loopT = -1

            Next
        Next

        s = s + "<BR/><I><SPAN style='font-size:10px'>"
        ' Both placeholders are filled with empty strings, so 'User Guide' stays plain text with
        ' no link markup.
        s = s + String.Format(Translator.Translate("For full details on this and associated topics, please consult the product {0}User Guide{1}."), "", "")
        s = s + "</SPAN></I>"

        ' Strips markers and Office fragments before the head is put in front.
        Call CleanGlossary(s)

        Dim glossaryHead As String = ""
        glossaryHead += " <html xmlns:v='urn:schemas-microsoft-com:vml'>"
        glossaryHead += "<head>"
        glossaryHead += "<style>"
        ' Lets the browser render v: namespaced elements through its default VML behaviour.
        glossaryHead += "v\:* {behavior:url(#default#VML);}"
        glossaryHead += ".shape {behavior:url(#default#VML);}"
        glossaryHead += "</style>"
        glossaryHead += "</head>"

        Dim glossary_PDF As String = ""

        ' Wrapped in a conditional comment, so the shape fragment is only parsed where the browser
        ' reports VML support.
        glossary_PDF += "<!--[if gte vml 1]><v:shape "
        glossary_PDF += "<v:imagedata/>"
        glossary_PDF += "</v:shape><![endif]-->"



        s = glossaryHead + s + glossary_PDF

        s += "</DIV></BODY></HTML>"

        ' Mono's browser control has no document without a browser engine, so nothing is written there.
        WebBrowser1.Document?.OpenNew(True)
        WebBrowser1.Document?.Write(s)

        ' Pumps messages until loading ends, so the body exists for UpdateZoom, which
        ' OnActiveFieldChanged calls next.
        If WebBrowser1.Document?.Body IsNot Nothing Then
            Do
                Application.DoEvents()
            Loop While WebBrowser1.ReadyState = WebBrowserReadyState.Loading
        End If

    End Sub
    ''' <summary>
    ''' Each pass finds the first '#glossarytopic:' marker, takes it through the next '#', and
    ''' removes every copy of that exact marker, until none is left; the second loop does the same
    ''' for end markers. The later replacements drop empty o:p paragraph tags, their leftover pieces
    ''' and non-breaking spaces standing alone between tags.
    ''' </summary>
    Private Sub CleanGlossary(ByRef s As String)
        Dim ia As Integer
        Dim ib As Integer


        'delete all topic names
        Do
            ia = InStr(s, "#glossarytopic:")
            If ia > 0 Then
                ib = InStr(ia + 1, s, "#")
                Dim s1 As String
                s1 = Mid(s, ia, ib - ia + 1)
                s = Replace(s, s1, "")
            End If
        Loop Until ia = 0

        Do
            ia = InStr(s, "#endglossarytopic")
            If ia > 0 Then
                ib = InStr(ia + 1, s, "#")
                Dim s2 As String
                s2 = Mid(s, ia, ib - ia + 1)
                s = Replace(s, s2, "")
            End If
        Loop Until ia = 0

        s = Replace(s, "<o:p>&nbsp;</o:p>", "")
        s = Replace(s, "</span>o:p>", "")
        s = Replace(s, "</span>/o:p>", "")
        s = Replace(s, " o:p>", "")
        s = Replace(s, ">" & ChrW(160) & "<", "><")
        s = Replace(s, "> /span>", "")

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The label shows what the next click will do. OnRefresh then passes the form itself, so
        ' on unlocking the field now active is drawn and focus returns to this form on the timer
        ' tick.
        isLocked = Not isLocked

        If isLocked Then
            LinkLabel1.Text = Translator.Translate("Unlock")
        Else
            LinkLabel1.Text = Translator.Translate("Lock")
        End If

        OnRefresh(True, Me)
    End Sub

    Private Sub UpdateGlossaryByWrite(ByVal htmltocontent As String)

        ' Setting DocumentText starts a navigation so that a document can exist for the write
        ' below; while there is none, the ?. calls do nothing.
        If WebBrowser1.Document Is Nothing Then
            WebBrowser1.DocumentText = Translator.Translate("(loading)")
        End If

        WebBrowser1.Document?.OpenNew(True)
        WebBrowser1.Document?.Write(htmltocontent)

    End Sub

    Private Sub UpdateGlossaryNoItemShow()

        Dim OutHTML As String = "<BODY><SPAN style='font-family:Verdana;font-size:9pt'>"
        OutHTML += Translator.Translate("(no data item selected.  Please click on an item in the Data Editor or other data input screen.)")
        OutHTML += "</SPAN></BODY>"

        Call UpdateGlossaryByWrite(OutHTML)

    End Sub


    ''' <summary>
    ''' Writes the first part of the page: the field heading, the editor tooltip, value and range,
    ''' and schema facts. It falls back to the no-item page when there is no active field or when
    ''' DataItemEditorFactory returns no editor.
    ''' </summary>
    Private Sub UpdateGuiInternal()

        Dim sf As IDataItem
        sf = dataFile.SelectedItems.ActiveDataField
        If sf Is Nothing Then

            Call UpdateGlossaryNoItemShow()
            Exit Sub
        End If

        Dim idt As DataItemEditor
        idt = DataItemEditorFactory.Create(dataFile, sf)
        If idt Is Nothing Then
            Call UpdateGlossaryNoItemShow()
            Exit Sub

        End If

        Dim glossary_item_nodedisplay As String = DataModelUtilities.UtilDataModelDisplay.GetFieldPresentationStyle(dataFile, sf, True)
        If sf.Schema.Readonly Then
            glossary_item_nodedisplay += " <I>" + Translator.Translate("(read-only)") + "</I>"
        End If


        ' The editor state value is shown on the 'Units' line, and '(none)' is shown when it is
        ' empty.
        Dim input_e As String = idt.State.Value
        If input_e = "" Then input_e = Translator.Translate("(none)")
        Dim q_r As String = idt.DisplayRange
        Dim q_b As String = idt.State.Tooltip

        'additional information about nodeitem
        Dim q_ml As String = ""
        If sf.Schema.StringMaxLengthPresent Then
            q_ml = sf.Schema.StringMaxLength
        End If

        ' Result marks an output; ia, id and twoohei decide the Analysis Set, Demand Set and Time
        ' Segment notes further down.
        Dim io As Boolean = sf.Schema.Result
        Dim ia As Boolean = sf.Schema.InAnalysisSet
        Dim id As Boolean = sf.Schema.InDemandSet
        Dim twoohei As Boolean = sf.Schema.InTimesegment

        Dim desc As String = ""

        'now define the look of glossary window
        desc += "<BODY >"

        'these are the main heading for each data item
        desc += "<SPAN style='font-family:Verdana;font-size:11pt;color:Navy'> "
        desc += "<B>" & glossary_item_nodedisplay & "</B></SPAN>"


        'this part is for the main description
        desc += "<HR/><DIV style='font-family:Verdana;font-size:8pt;'> "

        desc += "<B>" & q_b & "</B><BR/>"

        desc += "</DIV>"

        'these are secondary descriptions/I/O Design section (style font is different)
        desc += "<DIV style='font-family:Verdana;font-size:7pt;'> "

        desc += "<HR/>" & String.Format(Translator.Translate("Units: {0}"), input_e) & "<BR/>"
        desc += q_r + "<BR/>"

        If q_ml <> "" Then desc += String.Format(Translator.Translate("Max length: {0}"), q_ml) & "<BR/>"


        'show the input/ouput description of the data item
        Dim outputColor As String = System.Drawing.ColorTranslator.ToHtml(ColorPalette.GetOutputColor())

        desc += Translator.Translate("Input/output: ") & _
            IIf(io, "<span style='background-color:" & outputColor & "'>" + Translator.Translate("Output") + "</span>", Translator.Translate("Input")) & "<BR/>"

        ' Only an explicit 'false' on b:showForMinorLink adds the note; a missing attribute or any
        ' other value adds nothing.
        If Not sf.Schema.SchemaNode.Attributes("b:showForMinorLink") Is Nothing AndAlso _
        sf.Schema.SchemaNode.Attributes("b:showForMinorLink").InnerText = "false" Then

            desc += "<BR/>" & Translator.Translate("This data item is NOT available for minor links.") & "<BR/>"

        End If

        ' The Analysis Set note needs both the schema flag and a True result from
        ' HelperTr2AnalysisSets() on the data file.
        If ia And dataFile.AnalysisSetManager().HelperTr2AnalysisSets() Then desc += "<BR/>" + Translator.Translate("This data item can be entered separately for each Analysis Set.") & "<BR/>"
        If id Then desc += "<BR/>" + Translator.Translate("This data item can be entered separately for each Demand Set.") & "<BR/>"
        If twoohei Then desc += "<BR/>" + Translator.Translate("This data item is calculated or is available separately for each Time Segment.") & "<BR/>"

        ' Aggregation methods are listed only for outputs, in upper case. Any exception while
        ' reading them is swallowed, so the rest of the page is still written.
        Try
            If io Then
                If sf.Schema.SchemaNode.Attributes("b:spaceAggregateType") IsNot Nothing Then
                    desc += "<BR/>" + String.Format(Translator.Translate("When combining link/arm results to produce a network/junction total, this data item is combined using the following method: {0}"), "<B>" + UCase(sf.Schema.SchemaNode.Attributes("b:spaceAggregateType").InnerText) + "</B>") + "<BR/>"
                End If

                If sf.Schema.SchemaNode.Attributes("b:timeAggregateType") IsNot Nothing Then
                    desc += "<BR/>" + String.Format(Translator.Translate("When combining time segment results to produce a summary over the entire time period, this data item is combined using the following method: {0}"), "<B>" + UCase(sf.Schema.SchemaNode.Attributes("b:timeAggregateType").InnerText) + "</B>") + "<BR/>"
                End If
            End If
        Catch e As Exception

        End Try

        'close out the glossary window section
        desc += "</DIV></BODY>"

        Call UpdateGlossaryByWrite(desc)
    End Sub

End Class
End Namespace
