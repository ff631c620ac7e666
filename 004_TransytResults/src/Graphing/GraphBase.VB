Namespace Graphing
Public Class GraphBase
    Public Sub New(ByVal GraphTitleIn As String, ByVal XLabelIn As String, ByVal YLabelIn As String)
        m_XLabel = XLabelIn
        m_YLabel = YLabelIn
        m_Title = GraphTitleIn
    End Sub

    '=============================================================================================
    '============================== Private Member Variables =====================================
    '=============================================================================================
    Private m_XLabel As String
    Private m_YLabel As String
    Private m_Title As String
    '=============================================================================================
    '============================== Public Properties ============================================
    '=============================================================================================

    Public ReadOnly Property XLabel() As String
        Get
            Return m_XLabel
        End Get
    End Property


    Public ReadOnly Property YLabel() As String
        Get
            Return m_YLabel
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return m_Title
        End Get
    End Property
End Class
End Namespace
