Imports System.ComponentModel
Imports System.Xml

Imports Core

Namespace TransytResults
    ''' <summary>
    ''' Holds the settings for the AIMSUN link under a TrafficOptionsSection. Its only child is a
    ''' AimsunRunSettings, which it owns and disposes.
    ''' </summary>
    Public Class AimsunSettings
        Implements IModelObject, IDisposable

#Region "Model"

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        Private m_Parent As TrafficOptionsSection

        ReadOnly Property Parent As TrafficOptionsSection
            Get
                Return (Me.m_Parent)
            End Get
        End Property

        Private ReadOnly Property Implements_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return (Me.m_Parent)
            End Get
        End Property

        Private ReadOnly m_Schema As SchemaModel.SchemaElement

        ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IModelObject.Schema
            Get
                Return (Me.m_Schema)
            End Get
        End Property


        Private WithEvents _RunSettings As AimsunRunSettings

        <CollectionItem(True,
            False)>
        Public ReadOnly Property RunSettings As AimsunRunSettings
            Get
                Return Me._RunSettings
            End Get
        End Property

        Public Sub New(ByVal parentIn As TrafficOptionsSection)
            MyClass.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As TrafficOptionsSection, ByVal SetDefaults As Boolean)

            m_Parent = parentIn

            ' The schema must be set before AimsunRunSettings is created, because that constructor
            ' reads this object's schema to find its "RunSettings" child.
            m_Schema = Me.m_Parent.Schema.Children("AIMSUN")
            ' SetDefaults is passed down, so the whole subtree is either defaulted or left to be
            ' copied or loaded.
            _RunSettings = New AimsunRunSettings(Me, SetDefaults)

        End Sub

        Public Sub New(ByVal parentIn As TrafficOptionsSection, ByVal itemToClone As AimsunSettings)

            MyBase.New()

            Me.m_Parent = parentIn

            Me.m_Schema = itemToClone.Schema

            ' Builds the child structure only. Values arrive when Merge calls AddChild.
            _RunSettings = New AimsunRunSettings(Me, itemToClone.RunSettings)

        End Sub

        ''' <summary>
        ''' Passes on child changes with the original sender unchanged.
        ''' </summary>
        Private Sub RunSettings_DataChanged(ByVal sender As IHierarchyNode, ByVal eventData As IDataChangeArgs) Handles _RunSettings.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, eventData)
        End Sub

#End Region

        Private disposedValue As Boolean ' To detect redundant calls

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Disposing the run settings also disposes everything below them. The parent
                    ' is only released.
                    _RunSettings.Dispose()
                    _RunSettings = Nothing
                    Me.m_Parent = Nothing

                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

#Region "Clone"

        ''' <summary>
        ''' parentIn must be a TrafficOptionsSection, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim clone As AimsunSettings = New AimsunSettings(DirectCast(parentIn,
                TrafficOptionsSection), Me)

            clone.AddChild(Me)

            Return clone

        End Function

        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim cloneSourceItem As AimsunSettings = DirectCast(itemToCloneFrom,
                AimsunSettings)

            ' Value copying is handed to AimsunRunSettings, which also copies its results section.
            Me.RunSettings.AddChild(cloneSourceItem.RunSettings)

        End Sub


#End Region
#Region "Load XML"
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            Dim childNode As XmlNode

            ' A missing RunSettings element leaves the run settings unchanged.
            childNode = xmlNode.SelectSingleNode("RunSettings")
            If (Not childNode Is Nothing) Then
                Me.RunSettings.WriteXml(childNode)
            End If

        End Sub

#End Region

#Region "Save As XML"

        Public Sub WriteText(XmlTextWriter As IO.StreamWriter) Implements IModelObject.WriteText

            ' When not permitted, neither the AIMSUN element nor any of its run settings are
            ' written.
            If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema)) Then

                XmlTextWriter.WriteLine("<AIMSUN>")
                RunSettings.WriteText(XmlTextWriter)
                XmlTextWriter.WriteLine("</AIMSUN>")

            End If

        End Sub

#End Region

    End Class
End Namespace
