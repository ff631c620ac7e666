Imports Localisation

Namespace PadlockControls
Public Class PadlockControl
    Inherits PadlockControlBase

    'A two-state padlock for a data screen.  Locked, the screen keeps showing its current item
    'when the selection moves elsewhere; unlocked, it follows the selection.
    Public Delegate Sub StateChangedHandler()
    Public Event StateChanged As StateChangedHandler

    Public Enum PadlockIconSize
        Medium = 0
        Large = 1
        Small = 2
    End Enum

#Region "Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_blnLocked = False
        UpdateDisplay()

    End Sub

#End Region

#Region "Properties"
    Private m_blnLocked As Boolean

    ''' <summary>
    ''' Does not raise StateChanged; only a click does.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            Return m_blnLocked
        End Get
        Set(ByVal value As Boolean)
            m_blnLocked = value
            UpdateDisplay()
        End Set
    End Property

    Public Property IconSize() As PadlockIconSize
        Get
            Return m_IntIconSize
        End Get
        Set(ByVal value As PadlockIconSize)
            m_IntIconSize = value
            UpdateDisplay()
        End Set
    End Property
    Private m_IntIconSize As PadlockIconSize = PadlockIconSize.Large

    Public Property LockedTooltip() As String
        Get
            Return m_strLockedTooltip
        End Get
        Set(ByVal value As String)
            m_strLockedTooltip = value
            UpdateDisplay()
        End Set
    End Property
    Private m_strLockedTooltip As String = Translator.Translate("The screen is locked to the current item.  Click the padlock again to unlock it.")

    Public Property UnlockedTooltip() As String
        Get
            Return m_strUnlockedTooltip
        End Get
        Set(ByVal value As String)
            m_strUnlockedTooltip = value
            UpdateDisplay()
        End Set
    End Property
    Private m_strUnlockedTooltip As String = Translator.Translate("Click the padlock to lock the screen to the current item.")

    ''' <summary>
    ''' Large shows the large images; Medium and Small the medium ones.
    ''' </summary>
    Public Sub UpdateDisplay()
        Me.ToolTip1.AutomaticDelay = 0
        If m_blnLocked Then
            If Me.IconSize = PadlockIconSize.Large Then
                Me.BackgroundImage = picLOCKED.Image
            Else
                Me.BackgroundImage = picLOCKEDMedium.Image
            End If
            m_strTooltip = LockedTooltip
        Else
            If Me.IconSize = PadlockIconSize.Large Then
                Me.BackgroundImage = picUNLOCKED.Image
            Else
                Me.BackgroundImage = picUNLOCKEDMedium.Image
            End If
            m_strTooltip = UnlockedTooltip
        End If

        Me.ToolTip1.SetToolTip(Me, m_strTooltip)
    End Sub

#End Region

#Region "Private"
    Private m_strTooltip As String
#End Region

    ''' <summary>
    ''' Handles Click and DoubleClick together, so a quick second click toggles again.
    ''' </summary>
    Private Sub PadlockControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Me.DoubleClick
        m_blnLocked = Not m_blnLocked
        UpdateDisplay()
        RaiseEvent StateChanged()
    End Sub

    Private Sub PadlockControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateDisplay()
    End Sub

    Private Sub PadlockControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.ToolTip1.SetToolTip(Me, m_strTooltip)
    End Sub

    Private Sub PadlockControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.ToolTip1.SetToolTip(Me, "")
    End Sub
End Class
End Namespace
