' Holds seven on/off report flags, each a BoolDataItem, beneath the ReportSignalsInput schema
' element of its ReportSignalsSet parent, and moves them between that element, text output and XML
' input. The parent builds it with either the defaults constructor or the clone constructor. Merge
' pairs the clone constructor with AddChild, so structure and values are copied in two separate
' steps. WriteText emits the flags as child elements of a ReportSignalsInput tag and WriteXml
' reads the same element names back, so each name must stay identical in both methods. A change on
' any flag surfaces through this object's DataChangedEvent.
Imports System.Xml
Namespace TransytResults
    Public Class InputSignalReports
        Implements IDisposable, Core.IModelObject


#Region " Constructors etc. "


        ''' <summary>
        ''' Shortcut for the defaults path, so every flag receives its schema default.
        ''' </summary>
        Public Sub New(ByVal parentIn As ReportSignalsSet)

            Me.New(parentIn, True)

        End Sub

        ''' <summary>
        ''' _Parent must be set before _Schema, because the schema is looked up as the
        ''' ReportSignalsInput child of the parent's schema. The parent therefore needs its own
        ''' Schema ready before calling this, and ReportSignalsSet arranges that by assigning
        ''' _Schema before building its children. With SetDefaults False the flags are created but
        ''' InitializeFieldValue is skipped, so their values come only from whatever is later loaded
        ''' or copied in.
        ''' </summary>
        Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal SetDefaults As Boolean)


            _Parent = parentIn
            _Schema = _Parent.Schema.Children("ReportSignalsInput")

            ' The string given to each flag is the same text used as its element name in WriteText
            ' and WriteXml, so renaming one means renaming it in all three places.
            _ControllerStreamData = New DataTypes.BoolDataItem(Me, "ControllerStreamData")
            _PhaseData = New DataTypes.BoolDataItem(Me, "PhaseData")
            _LibraryStageData = New DataTypes.BoolDataItem(Me, "LibraryStageData")
            _StageSequenceData = New DataTypes.BoolDataItem(Me, "StageSequenceData")
            _ClearanceTimes = New DataTypes.BoolDataItem(Me, "ClearanceTimes")
            _IntergreenMatrix = New DataTypes.BoolDataItem(Me, "IntergreenMatrix")
            _BannedStageChangeMatrix = New DataTypes.BoolDataItem(Me, "BannedStageChangeMatrix")

            ' Each flag needs its own InitializeFieldValue call; a flag created above but left out here
            ' gets no schema default.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllerStreamData)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PhaseData)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LibraryStageData)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StageSequenceData)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ClearanceTimes)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IntergreenMatrix)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BannedStageChangeMatrix)

            End If
        End Sub


        ''' <summary>
        ''' Copies structure only: the schema element and each flag's schema come from itemToClone,
        ''' but no values are copied. Merge follows this with AddChild to copy the values. parentIn
        ''' may be a different ReportSignalsSet from itemToClone's parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal itemToClone As InputSignalReports)

            _Parent = parentIn
            ' Taken from the source rather than looked up from parentIn, so the clone keeps the
            ' source's schema element even under another parent.
            _Schema = itemToClone.Schema

            Me._ControllerStreamData = New DataTypes.BoolDataItem(Me, itemToClone._ControllerStreamData.Schema)
            Me._PhaseData = New DataTypes.BoolDataItem(Me, itemToClone._PhaseData.Schema)
            Me._LibraryStageData = New DataTypes.BoolDataItem(Me, itemToClone._LibraryStageData.Schema)
            Me._StageSequenceData = New DataTypes.BoolDataItem(Me, itemToClone._StageSequenceData.Schema)
            Me._ClearanceTimes = New DataTypes.BoolDataItem(Me, itemToClone._ClearanceTimes.Schema)
            Me._IntergreenMatrix = New DataTypes.BoolDataItem(Me, itemToClone._IntergreenMatrix.Schema)
            Me._BannedStageChangeMatrix = New DataTypes.BoolDataItem(Me, itemToClone._BannedStageChangeMatrix.Schema)

        End Sub


        ''' <summary>
        ''' Set by Dispose(Boolean) and exposed through IsDisposed.
        ''' </summary>
        Private disposedValue As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Disposes each flag and drops the parent reference, and the disposedValue check turns a
        ''' second call into a no-op. Afterwards the fields are Nothing, so the flag properties
        ''' return Nothing and WriteText, WriteXml and AddChild cannot work on a disposed instance.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            If Not Me.disposedValue Then
                If disposing Then
                    Me._ControllerStreamData.Dispose()
                    ' Because the field is declared WithEvents, assigning Nothing also detaches
                    ' OnChildDataChanged from that flag's DataChangedEvent.
                    _ControllerStreamData = Nothing

                    Me._PhaseData.Dispose()
                    _PhaseData = Nothing

                    Me._LibraryStageData.Dispose()
                    _LibraryStageData = Nothing

                    Me._StageSequenceData.Dispose()
                    _StageSequenceData = Nothing

                    Me._ClearanceTimes.Dispose()
                    _ClearanceTimes = Nothing

                    Me._IntergreenMatrix.Dispose()
                    _IntergreenMatrix = Nothing

                    Me._BannedStageChangeMatrix.Dispose()
                    _BannedStageChangeMatrix = Nothing

                    Me._Parent = Nothing
                End If
            End If
            ' Set even when disposing is False, so such a call marks the object disposed without
            ' releasing the flags.
            disposedValue = True

        End Sub
        ''' <summary>
        ''' Public entry point that runs the disposing branch, so the flags are actually released.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Returns a new instance under parent_ carrying this object's values and leaves this
        ''' instance unchanged. parent_ must be a ReportSignalsSet, or DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parent_ As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim new_ As New InputSignalReports(DirectCast(parent_, ReportSignalsSet), Me)
            ' The clone constructor copied only schemas, so this step carries the seven values
            ' from Me into new_.
            new_.AddChild(Me)
            Return new_
        End Function

        ''' <summary>
        ''' Copies values rather than adding a child: itemToCopy must be an InputSignalReports, and
        ''' each flag here is updated from the matching flag through CopyFrom. The flag objects
        ''' themselves are kept, so their event wiring to this object survives.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim otherClass As InputSignalReports = DirectCast(itemToCopy, InputSignalReports)

            Me._ControllerStreamData.CopyFrom(otherClass._ControllerStreamData)
            Me._PhaseData.CopyFrom(otherClass._PhaseData)
            Me._LibraryStageData.CopyFrom(otherClass._LibraryStageData)
            Me._StageSequenceData.CopyFrom(otherClass._StageSequenceData)
            Me._ClearanceTimes.CopyFrom(otherClass._ClearanceTimes)
            Me._IntergreenMatrix.CopyFrom(otherClass._IntergreenMatrix)
            Me._BannedStageChangeMatrix.CopyFrom(otherClass._BannedStageChangeMatrix)

        End Sub

        ''' <summary>
        ''' The element names written here are the ones WriteXml selects, and the outer
        ''' ReportSignalsInput tag is the one ReportSignalsSet.WriteXml looks for, so this output
        ''' can be read back through the parent.
        ''' </summary>
        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText

            Dim outerXMLString As String

            ' When the checker rejects this schema nothing at all is written, not even an empty
            ' ReportSignalsInput element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' WriteLine ends the opening and closing tags with a line break, but the flags use
                ' Write, so all seven land on one line between them in the order below.
                writer.WriteLine("<ReportSignalsInput>")


                ' For each flag, an empty string from its WriteXml becomes a self-closing tag such
                ' as <ControllerStreamData/>. Any other string s is wrapped as
                ' <ControllerStreamData>s</ControllerStreamData>.
                outerXMLString = Me._ControllerStreamData.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<ControllerStreamData/>")
                Else
                    writer.Write("<ControllerStreamData>" & outerXMLString & "</ControllerStreamData>")
                End If

                outerXMLString = Me._PhaseData.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<PhaseData/>")
                Else
                    writer.Write("<PhaseData>" & outerXMLString & "</PhaseData>")
                End If

                outerXMLString = Me._LibraryStageData.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<LibraryStageData/>")
                Else
                    writer.Write("<LibraryStageData>" & outerXMLString & "</LibraryStageData>")
                End If

                outerXMLString = Me._StageSequenceData.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<StageSequenceData/>")
                Else
                    writer.Write("<StageSequenceData>" & outerXMLString & "</StageSequenceData>")
                End If

                outerXMLString = Me._ClearanceTimes.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<ClearanceTimes/>")
                Else
                    writer.Write("<ClearanceTimes>" & outerXMLString & "</ClearanceTimes>")
                End If

                outerXMLString = Me._IntergreenMatrix.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<IntergreenMatrix/>")
                Else
                    writer.Write("<IntergreenMatrix>" & outerXMLString & "</IntergreenMatrix>")
                End If

                outerXMLString = Me._BannedStageChangeMatrix.WriteXml()
                If outerXMLString = "" Then
                    writer.Write("<BannedStageChangeMatrix/>")
                Else
                    writer.Write("<BannedStageChangeMatrix>" & outerXMLString & "</BannedStageChangeMatrix>")
                End If

                writer.WriteLine("</ReportSignalsInput>")
            End If

        End Sub


        ''' <summary>
        ''' Reads the flags from child elements of node; SelectSingleNode takes only the first
        ''' element of each name, and an absent element leaves that flag as it was.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim currentNode As XmlNode

            ' Each lookup is relative to node, so node must be the ReportSignalsInput element
            ' itself, which is what ReportSignalsSet.WriteXml passes in.
            currentNode = node.SelectSingleNode("ControllerStreamData")
            If Not (currentNode Is Nothing) Then
                Me._ControllerStreamData.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("PhaseData")
            If Not (currentNode Is Nothing) Then
                Me._PhaseData.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("LibraryStageData")
            If Not (currentNode Is Nothing) Then
                Me._LibraryStageData.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("StageSequenceData")
            If Not (currentNode Is Nothing) Then
                Me._StageSequenceData.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("ClearanceTimes")
            If Not (currentNode Is Nothing) Then
                Me._ClearanceTimes.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("IntergreenMatrix")
            If Not (currentNode Is Nothing) Then
                Me._IntergreenMatrix.ReadXml(currentNode)
            End If

            currentNode = node.SelectSingleNode("BannedStageChangeMatrix")
            If Not (currentNode Is Nothing) Then
                Me._BannedStageChangeMatrix.ReadXml(currentNode)
            End If

        End Sub

        ''' <summary>
        ''' Raised only from OnChildDataChanged, so only flag changes reach listeners through it.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Forwards every flag's change upward with the original sender and arguments, so a
        ''' listener sees the changed BoolDataItem as sender rather than this object.
        ''' ReportSignalsSet forwards it on in the same way.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal DCA As Core.IDataChangeArgs) Handles _ControllerStreamData.DataChangedEvent, _PhaseData.DataChangedEvent, _LibraryStageData.DataChangedEvent, _StageSequenceData.DataChangedEvent, _ClearanceTimes.DataChangedEvent, _IntergreenMatrix.DataChangedEvent, _BannedStageChangeMatrix.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, DCA)
        End Sub

        Public ReadOnly Property Parent() As ReportSignalsSet
            Get
                Return _Parent
            End Get
        End Property

        Private _Parent As ReportSignalsSet
        ''' <summary>
        ''' Kept private so callers use the typed Parent, while the IHierarchyNode contract still
        ''' reaches the same reference.
        ''' </summary>
        Private ReadOnly Property ParentModelObject() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property
        ''' <summary>
        ''' ReadOnly, so it is fixed by whichever constructor runs and never follows a later change
        ''' of parent.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me._Schema
            End Get
        End Property


        ''' <summary>
        ''' WithEvents is what lets the Handles clause on OnChildDataChanged subscribe to this flag,
        ''' and the subscription moves with every assignment to the field.
        ''' </summary>
        Private WithEvents _ControllerStreamData As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllerStreamData() As DataTypes.BoolDataItem
            Get
                Return Me._ControllerStreamData
            End Get
        End Property

        Private WithEvents _PhaseData As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property PhaseData() As DataTypes.BoolDataItem
            Get
                Return Me._PhaseData
            End Get
        End Property

        Private WithEvents _LibraryStageData As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property LibraryStageData() As DataTypes.BoolDataItem
            Get
                Return Me._LibraryStageData
            End Get
        End Property

        Private WithEvents _StageSequenceData As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property StageSequenceData() As DataTypes.BoolDataItem
            Get
                Return Me._StageSequenceData
            End Get
        End Property

        Private WithEvents _ClearanceTimes As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ClearanceTimes() As DataTypes.BoolDataItem
            Get
                Return Me._ClearanceTimes
            End Get
        End Property

        Private WithEvents _IntergreenMatrix As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property IntergreenMatrix() As DataTypes.BoolDataItem
            Get
                Return Me._IntergreenMatrix
            End Get
        End Property

        Private WithEvents _BannedStageChangeMatrix As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property BannedStageChangeMatrix() As DataTypes.BoolDataItem
            Get
                Return Me._BannedStageChangeMatrix
            End Get
        End Property

    End Class
End Namespace
