Imports Core
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry
Imports TRANSYT.Netcon.DiagramDataNS

Namespace TransytDiagram
''' <summary>
''' A diagram node for one dial line on a timing wheel. It holds the stage ID, the time it points
''' at, its dial type, the stage index and whether the stage is the base stage. It has no model
''' object, so XDataNodeItem throws. Position is assigned from outside, and disposal only releases
''' references. The wheel creates a start line and an end line per stage, plus one reference line
''' whose ID is Nothing and whose index is -1.
''' </summary>
Public Class TimingWheelStageLine
    Inherits DiagramNode

    Private m_diagramData As DiagramContext
    Private m_position As Vector3D
    Private m_timingWheel As DiagramObjectTimingWheel = Nothing
    Private m_stageId As String
    Private m_stageTime As Integer
    Private m_dialType As DialType
    ''' <summary>
    ''' The default of -1 matches the index passed for the reference dial, which has no stage.
    ''' </summary>
    Private m_stageIndex As Integer = -1
    Private m_isBaseStage As Boolean = False

    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return Me.m_diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return Me.m_timingWheel
        End Get
    End Property

    ''' <summary>
    ''' Same object as Parent, but typed as the timing wheel, so callers can reach its time/angle
    ''' helpers.
    ''' </summary>
    Public ReadOnly Property ParentWorld As DiagramObjectTimingWheel
        Get
            Return Me.m_timingWheel
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            ' Always throws NotImplementedException; no data-file object backs a dial line.
            Throw New NotImplementedException("Timing line node doesn't exist in data file!!!")
        End Get
    End Property

    Public ReadOnly Property StageId As String
        Get
            Return Me.m_stageId
        End Get
    End Property

    Public ReadOnly Property CurrentStageIndex As Integer
        Get
            Return Me.m_stageIndex
        End Get
    End Property

    Public ReadOnly Property CurrentStageIsBase As Boolean
        Get
            Return Me.m_isBaseStage
        End Get
    End Property

    ''' <summary>
    ''' Settable, so the dial can point at a new time without rebuilding the node; stage ID, index
    ''' and dial type stay fixed.
    ''' </summary>
    Public Property CurrentStageTime As Integer
        Get
            Return Me.m_stageTime
        End Get

        Set
            Me.m_stageTime = value
        End Set
    End Property

    ''' <summary>
    ''' Not set by the constructor, so it holds its default value until assigned.
    ''' </summary>
    Public Property Position As Vector3D
        Get
            Return Me.m_position
        End Get

        Set
            Me.m_position = value
        End Set
    End Property

    Public ReadOnly Property DialType As DialType
        Get
            Return Me.m_dialType
        End Get
    End Property

    Public Sub New(diagramDataIn As DiagramContext, timingWheelIn As DiagramObjectTimingWheel, stageIdIn As String, stageTimeIn As Integer, dialTypeIn As DialType, stageIndexIn As Integer, isStageBaseIn As Boolean)
        Me.m_diagramData = diagramDataIn
        Me.m_timingWheel = timingWheelIn
        Me.m_stageId = stageIdIn
        Me.m_stageTime = stageTimeIn
        Me.m_dialType = dialTypeIn
        Me.m_stageIndex = stageIndexIn
        Me.m_isBaseStage = isStageBaseIn
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    Protected Overrides Sub OnRecalculated()
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub

    ''' <summary>
    ''' Clears references only; the stage fields keep their values.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me.m_position = Nothing
        Me.m_diagramData = Nothing
        Me.m_timingWheel = Nothing
    End Sub

End Class
End Namespace
