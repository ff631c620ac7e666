Option Strict Off
Option Explicit On

Namespace FlowGraphs
Class FlowSeries
    Private m_Items As List(Of SourceLinkItem)
    Private m_EndPoint As Framework.GenericClasses.Geometry.Vector3D
    Private m_StartPoint As Framework.GenericClasses.Geometry.Vector3D
    Private m_HasItems As Boolean
    Private m_GraphRect As Rectangle
    Public ReadOnly Property Items() As List(Of SourceLinkItem)
        Get
            Return m_Items
        End Get
    End Property
    Public ReadOnly Property StartPoint() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return m_StartPoint
        End Get
    End Property
    Public ReadOnly Property EndPoint() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return m_EndPoint
        End Get
    End Property
    Public Sub Add(ByVal item As SourceLinkItem)
        m_Items.Add(item)
        If Not m_HasItems Then
            m_EndPoint = item.EndPoint
        ElseIf item.EndPoint.y > m_EndPoint.y Then
            m_EndPoint = item.EndPoint
        End If
        If Not m_HasItems Then
            m_StartPoint = item.StartPoint
        ElseIf item.StartPoint.y < m_StartPoint.y Then
            m_StartPoint = item.StartPoint
        End If
        If Not m_HasItems Then
            m_HasItems = True
        End If
    End Sub

    Public Sub DrawItems(ByVal graphics As Graphics, ByVal flag As Boolean)
        For Each item As SourceLinkItem In Items
            item.DrawStopline(graphics, flag)
        Next
    End Sub

    Public Sub DrawFlowLabels(ByVal graphics As Graphics)
        Dim format As StringFormat = New StringFormat
        Dim layoutRectangle As RectangleF = New RectangleF
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        format.FormatFlags = StringFormatFlags.NoClip
        Dim start As Framework.GenericClasses.Geometry.Vector3D = New Framework.GenericClasses.Geometry.Vector3D(Me.StartPoint)
        start.x = 5
        start.y = (start.y - 25)
        layoutRectangle.Width = 40.0!
        layoutRectangle.X = CType(start.x, Single)
        layoutRectangle.Height = 20.0!
        layoutRectangle.Y = CType(start.y, Single)
        Dim font As Font = New Font("Tahoma", 7.0!, FontStyle.Bold)
        graphics.DrawString("Source", font, Brushes.Black, layoutRectangle, format)
        layoutRectangle.X = (layoutRectangle.X + 35.0!)
        graphics.DrawString("Flow", font, Brushes.Black, layoutRectangle, format)
        layoutRectangle.X = CType((m_GraphRect.X + m_GraphRect.Width), Single)
        graphics.DrawString("Offset", font, Brushes.Black, layoutRectangle, format)
        font.Dispose()
    End Sub

    Public Sub DrawItemLabels(ByVal graphics As Graphics)
        For Each item As SourceLinkItem In Items
            item.DrawLabels(graphics)
        Next
    End Sub

    Public Sub New(ByVal GraphRect As Rectangle)
        m_Items = New List(Of SourceLinkItem)
        m_EndPoint = New Framework.GenericClasses.Geometry.Vector3D(10, 10)
        m_StartPoint = New Framework.GenericClasses.Geometry.Vector3D(0, 0)
        m_HasItems = False
        m_GraphRect = GraphRect
    End Sub

End Class
End Namespace

Namespace FlowGraphs
Public Class FlowGraph
    Inherits Graphing.GraphBase
    Public Sub New(ByVal GraphTitleIn As String, ByVal XLabelIn As String, ByVal YLabelIn As String)
        MyBase.New(GraphTitleIn, XLabelIn, YLabelIn)
    End Sub
End Class
End Namespace
