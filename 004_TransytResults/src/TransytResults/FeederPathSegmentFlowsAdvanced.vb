Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml
Imports System.IO
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities


Namespace TransytResults
''' <summary>
''' Settings under a flow profile's "Advanced" schema element. It holds one CSV-valued Detectors
''' item and passes that item's change notices up.
''' </summary>
Public Class FeederPathSegmentFlowsAdvanced
    Implements IDisposable
    Implements IModelObject
    Implements IAdvancedSettings
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private m_Parent As FlowProfile
    Public ReadOnly Property Parent() As FlowProfile
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly m_Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    Private WithEvents _Detectors As Framework.DataModel.Types.MetaCSV

#Region "Properties"
    <CollectionItem(True, False)>
    Public ReadOnly Property Detectors() As Framework.DataModel.Types.MetaCSV
        Get
            Return _Detectors
        End Get
    End Property
#End Region


    Public Sub New(parentIn As FlowProfile)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(parentIn As FlowProfile, SetDefaults As Boolean)

        m_Parent = parentIn

        ' parentIn must not be Nothing, and its schema must have an "Advanced" child. The schema
        ' is looked up through the parent before Detectors is built.
        m_Schema = m_Parent.Schema.Children("Advanced")

        _Detectors = New Framework.DataModel.Types.MetaCSV(Me, "Detectors")


        If SetDefaults Then
            ' Set Defaults
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Detectors)
        End If
    End Sub
    ''' <summary>
    ''' Clone constructor: takes only the schemas from itemToClone and applies no defaults. Merge
    ''' then fills in the values through AddChild.
    ''' </summary>
    Public Sub New(parentIn As FlowProfile, itemToClone As FeederPathSegmentFlowsAdvanced)

        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        _Detectors = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Detectors.Schema)
    End Sub

    Private m_IsDisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ' Dispose(bool disposing) executes in two distinct scenarios.
    ' If disposing equals true, the method has been called directly
    ' or indirectly by a user's code. Managed and unmanaged resources
    ' can be disposed.
    ' If disposing equals false, the method has been called by the 
    ' runtime from inside the finalizer and you should not reference 
    ' other objects. Only unmanaged resources can be disposed.
    Protected Overloads Overridable Sub Dispose(disposing As Boolean)
        ' The cleanup runs only once. Afterwards Detectors and Parent return Nothing.
        If Not m_IsDisposed Then
            If disposing Then
                ' Dispose of other managed resources.

                _Detectors.Dispose()
                _Detectors = Nothing


                m_Parent = Nothing

            End If
        End If
        m_IsDisposed = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' parentIn must be a FlowProfile, else CType throws InvalidCastException. Building first and
    ''' then calling AddChild gives a copy attached to parentIn that holds Me's values.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parameter As New FeederPathSegmentFlowsAdvanced(CType(parentIn, FlowProfile), Me)
        Parameter.AddChild(Me)
        Return Parameter
    End Function

    ''' <summary>
    ''' rhsParameter must be an FeederPathSegmentFlowsAdvanced, else CType throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(rhsParameter As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim rhs As FeederPathSegmentFlowsAdvanced = CType(rhsParameter, FeederPathSegmentFlowsAdvanced)

        _Detectors.CopyFrom(rhs._Detectors)

    End Sub

    ''' <summary>
    ''' Reads values from xmlNode. Only a direct child element named Detectors is read, the first
    ''' one if it repeats. If it is absent, the current value stays.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim XMLChild As XmlNode = Nothing

        XMLChild = xmlNode.SelectSingleNode("Detectors")
        If Not XMLChild Is Nothing Then _Detectors.ReadXml(XMLChild)

    End Sub
    Public Sub WriteText(sw As StreamWriter) Implements IModelObject.WriteText
        ' Nothing at all is written when the schema is not permitted for this object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            sw.WriteLine("<Advanced>")

            Dim Value As String = _Detectors.WriteXml()
            ' An empty value becomes a self-closing element. Detectors is written without a line
            ' break, so an empty value gives "<Advanced>" on one line, then
            ' "<Detectors/></Advanced>".
            If Value = "" Then
                sw.Write("<Detectors/>")
            Else
                sw.Write("<Detectors>" & Value & "</Detectors>")
            End If

            sw.WriteLine("</Advanced>")
        End If
    End Sub

    ''' <summary>
    ''' The child's sender is passed on unchanged, so handlers see the Detectors item as sender, not
    ''' this object.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Detectors.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
