' Groups the signal report settings beneath the ReportSignals schema element of a
' ReportSectionSettings parent: one GroupByControllerStream flag plus three child reports, one of
' them InputSignalReports. Each operation handles the flag itself and delegates the rest to the
' children in the fixed order input, output, diagrams. Construction, cloning, value copying,
' disposal, text output and XML reading therefore all cascade down the tree. Flag changes from
' below bubble up through this object's DataChangedEvent.
Imports System.Xml
Namespace TransytResults
    Public Class ReportSignalsSet
        Implements IDisposable, Core.IModelObject


#Region " Constructors etc. "


        ''' <summary>
        ''' Defaults path, so the flag and all three children receive their schema defaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As ReportSectionSettings)

            Me.New(parentIn, True)

        End Sub

        Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal SetDefaults As Boolean)


            _Parent = parentIn
            ' Must come before building the children, because each child finds its own schema
            ' element as a child of this Schema; InputSignalReports, for example, looks up
            ' ReportSignalsInput here.
            _Schema = _Parent.Schema.Children("ReportSignals")

            _GroupByControllerStream = New DataTypes.BoolDataItem(Me, "GroupByControllerStream")


            ' SetDefaults is passed through, so the whole subtree is either defaulted or left
            ' uninitialized together.
            _ReportSignalsInput = New InputSignalReports(Me, SetDefaults)
            _ReportSignalsOutput = New SignalOutputReport(Me, SetDefaults)
            _ReportSignalsDiagrams = New SignalDiagramsReport(Me, SetDefaults)

            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._GroupByControllerStream)

            End If
        End Sub


        ''' <summary>
        ''' Structural clone: the flag is rebuilt from the source's schema and each child through
        ''' its own clone constructor, with no values copied. Merge supplies the values afterwards
        ''' through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal itemToClone As ReportSignalsSet)

            _Parent = parentIn
            _Schema = itemToClone.Schema

            Me._GroupByControllerStream = New DataTypes.BoolDataItem(Me, itemToClone._GroupByControllerStream.Schema)


            Me._ReportSignalsInput = New InputSignalReports(Me, itemToClone._ReportSignalsInput)
            Me._ReportSignalsOutput = New SignalOutputReport(Me, itemToClone._ReportSignalsOutput)
            Me._ReportSignalsDiagrams = New SignalDiagramsReport(Me, itemToClone._ReportSignalsDiagrams)

        End Sub


        Private disposedValue As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Cascades disposal to the flag and to each child before dropping the parent reference.
        ''' The disposedValue guard makes repeat calls do nothing, and a call with disposing False
        ''' only sets the flag.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            If Not Me.disposedValue Then
                If disposing Then
                    Me._GroupByControllerStream.Dispose()
                    _GroupByControllerStream = Nothing


                    Me._ReportSignalsInput.Dispose()
                    ' Assigning Nothing to the WithEvents field also unhooks OnChildDataChanged
                    ' from that child.
                    _ReportSignalsInput = Nothing

                    Me._ReportSignalsOutput.Dispose()
                    _ReportSignalsOutput = Nothing

                    Me._ReportSignalsDiagrams.Dispose()
                    _ReportSignalsDiagrams = Nothing

                    Me._Parent = Nothing
                End If
            End If
            disposedValue = True

        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' parent_ must be a ReportSectionSettings or DirectCast throws; the clone constructor copies the
        ''' structure and AddChild then copies the values.
        ''' </summary>
        Public Function Merge(ByVal parent_ As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim new_ As New ReportSignalsSet(DirectCast(parent_, ReportSectionSettings), Me)
            new_.AddChild(Me)
            Return new_
        End Function

        ''' <summary>
        ''' Copies values, not structure: the flag goes through CopyFrom and each child through its
        ''' own AddChild, which in InputSignalReports copies its seven flags. Both objects must
        ''' already hold all three children, and every constructor shown creates them.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim otherClass As ReportSignalsSet = DirectCast(itemToCopy, ReportSignalsSet)

            Me._GroupByControllerStream.CopyFrom(otherClass._GroupByControllerStream)


            Me._ReportSignalsInput.AddChild(otherClass._ReportSignalsInput)

            Me._ReportSignalsOutput.AddChild(otherClass._ReportSignalsOutput)

            Me._ReportSignalsDiagrams.AddChild(otherClass._ReportSignalsDiagrams)

        End Sub

        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText

            Dim outerXMLString As String

            ' A rejected schema suppresses the whole subtree, so the three children write nothing
            ' even if their own schemas would pass.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                writer.WriteLine("<ReportSignals>")


                ' Same rule as the children's flags: an empty string gives a self-closing element,
                ' and anything else is wrapped in open and close tags.
                outerXMLString = Me._GroupByControllerStream.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<GroupByControllerStream/>")
                Else
                    writer.Write("<GroupByControllerStream>" & outerXMLString & "</GroupByControllerStream>")
                End If

                ' Each child writes its own wrapping element, which for InputSignalReports is
                ' ReportSignalsInput, and those names must match the ones WriteXml selects below.
                Me._ReportSignalsInput.WriteText(writer)

                Me._ReportSignalsOutput.WriteText(writer)

                Me._ReportSignalsDiagrams.WriteText(writer)

                writer.WriteLine("</ReportSignals>")
            End If

        End Sub


        ''' <summary>
        ''' Reads values from the child elements of node into this object; an element that is
        ''' absent leaves the matching item as it was.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim currentNode As XmlNode

            currentNode = node.SelectSingleNode("GroupByControllerStream")
            If Not (currentNode Is Nothing) Then
                Me._GroupByControllerStream.ReadXml(currentNode)
            End If

            ' The matched element is passed whole to the child, and the child's own lookups are
            ' relative to it.
            currentNode = node.SelectSingleNode("ReportSignalsInput")
            If Not (currentNode Is Nothing) Then
                Me._ReportSignalsInput.WriteXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("ReportSignalsOutput")
            If Not (currentNode Is Nothing) Then
                Me._ReportSignalsOutput.WriteXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("ReportSignalsDiagrams")
            If Not (currentNode Is Nothing) Then
                Me._ReportSignalsDiagrams.WriteXml(currentNode)
            End If

        End Sub

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Re-raises with the original sender, so a change two levels down still reports the
        ''' BoolDataItem that changed.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal DCA As Core.IDataChangeArgs) Handles _GroupByControllerStream.DataChangedEvent, _ReportSignalsInput.DataChangedEvent, _ReportSignalsOutput.DataChangedEvent, _ReportSignalsDiagrams.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, DCA)
        End Sub

        Public ReadOnly Property Parent() As ReportSectionSettings
            Get
                Return _Parent
            End Get
        End Property

        Private _Parent As ReportSectionSettings
        ''' <summary>
        ''' Lets the hierarchy reach the parent through the interface while Parent stays typed as
        ''' ReportSectionSettings.
        ''' </summary>
        Private ReadOnly Property ParentModelObject() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property
        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me._Schema
            End Get
        End Property


        Private WithEvents _GroupByControllerStream As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property GroupByControllerStream() As DataTypes.BoolDataItem
            Get
                Return Me._GroupByControllerStream
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on OnChildDataChanged can listen to this
        ''' child's DataChangedEvent.
        ''' </summary>
        Private WithEvents _ReportSignalsInput As InputSignalReports
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ReportSignalsInput() As InputSignalReports
            Get
                Return Me._ReportSignalsInput
            End Get
        End Property

        Private WithEvents _ReportSignalsOutput As SignalOutputReport
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ReportSignalsOutput() As SignalOutputReport
            Get
                Return Me._ReportSignalsOutput
            End Get
        End Property

        Private WithEvents _ReportSignalsDiagrams As SignalDiagramsReport
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ReportSignalsDiagrams() As SignalDiagramsReport
            Get
                Return Me._ReportSignalsDiagrams
            End Get
        End Property

    End Class
End Namespace
