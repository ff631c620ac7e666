' Represents one bend point on a timing wheel as a diagram node. It holds the stage index and
' stage start time it stands for, plus a position that is set from outside. It has no model object
' in the data file, so XDataNodeItem throws. Its lifecycle hooks do nothing except release
' references on disposal.
Imports Core
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry
Imports TRANSYT.Netcon.DiagramDataNS

Namespace TransytDiagram
Public Class TimingWheelBend
    Inherits DiagramNode

    Private m_diagramData As DiagramContext
    Private m_position As Vector3D
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return Me.m_diagramData
        End Get
    End Property

    Private m_timingWheel As DiagramObjectTimingWheel = Nothing
    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return Me.m_timingWheel
        End Get
    End Property

    Public ReadOnly Property ParentTimingWheel As DiagramObjectTimingWheel
        Get
            Return Me.m_timingWheel
        End Get
    End Property

    ''' <summary>
    ''' Not set by the constructor, so it holds its default value until some caller assigns it.
    ''' </summary>
    Public Property position As Vector3D
        Get
            Return Me.m_position
        End Get

        Set
            Me.m_position = value
        End Set
    End Property

    ''' <summary>
    ''' Always throws NotImplementedException, so generic code must not read the model item of this
    ''' node.
    ''' </summary>
    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Throw New NotImplementedException("Timing stage node doesnt exist in data file!!!")
        End Get
    End Property

    ''' <summary>
    ''' The wheel passes a real stage index for its offset bend and -1 for its resize bend.
    ''' </summary>
    Private m_stageIndex As Integer
    Public ReadOnly Property CurrentStageIndex As Integer
        Get
            Return Me.m_stageIndex
        End Get
    End Property

    ''' <summary>
    ''' Settable, unlike the index, so the start time can change after construction.
    ''' </summary>
    Private m_stageStartTime As Integer
    Public Property StageStartTime As Integer
        Get
            Return Me.m_stageStartTime
        End Get

        Set
            Me.m_stageStartTime = value
        End Set
    End Property

    Public Sub New(diagramDataIn As DiagramContext, timingWheelIn As DiagramObjectTimingWheel, stageIndexIn As Integer, stageStartTimeIn As Integer)
        Me.m_diagramData = diagramDataIn
        Me.m_timingWheel = timingWheelIn
        Me.m_stageIndex = stageIndexIn
        Me.m_stageStartTime = stageStartTimeIn
    End Sub

    Protected Overrides Sub OnDisposing()
        Me.m_position = Nothing
        Me.m_diagramData = Nothing
        Me.m_timingWheel = Nothing
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    Protected Overrides Sub OnRecalculated()
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub
End Class
End Namespace
