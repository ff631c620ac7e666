Imports Localisation

Namespace PadlockControls
Public Class PadlockMultiStateControl
    Inherits PadlockControlBase

    'THIS will let me put a padlock on a grid.  When the Grid has an ItemLink on it, the padlock locks it to the
    'Current Item (unless the user clicks).  When it has a set of rows, it locks it to the set of rows.
    'The idea is that you can move to a different item/set of rows and still be able to use the colour pickers, and the font.
    'UNLESS you click to unlock it.
    Public Delegate Sub StateChangedHandler()
    Public Event StateChanged As StateChangedHandler

    Public LockToTypeFirst As Boolean = True

    Public Enum PadlockIconSize
        Medium = 0
        Large = 1
    End Enum

    Public Enum LockState
        Unlocked = 0
        OnType = 1
        OnInstance = 2
        Frozen = 3
    End Enum

#Region "Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_enumState = LockState.Unlocked
        ' Field initialisers, including the tooltip strings, have already run by this point, so
        ' the first tooltip is translated.
        UpdateDisplay()

    End Sub


#End Region

#Region "Properties"
    Private m_enumState As LockState


    ''' <summary>
    ''' Setting a value outside LockState, such as CType(4, LockState), throws
    ''' NotImplementedException in UpdateDisplay.
    ''' </summary>
    Public Property State() As LockState
        Get
            Return m_enumState
        End Get
        Set(ByVal value As LockState)
            ' Does not raise StateChanged.
            m_enumState = value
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
    Public m_IntIconSize As PadlockIconSize = PadlockIconSize.Large

    Public ReadOnly Property IsReadonly As Boolean
        Get
            ' Only Frozen counts as read-only. OnType and OnInstance do not.
            Return Me.m_enumState.Equals(LockState.Frozen)
        End Get
    End Property


    Public Sub UpdateDisplay()
        ' A zero delay shows the tooltip as soon as the pointer enters.
        Me.ToolTip1.AutomaticDelay = 0
        Select Case m_enumState
            Case LockState.Unlocked
                ' Any IconSize other than Medium shows the large image.
                If Me.IconSize = PadlockIconSize.Medium Then
                    Me.BackgroundImage = picUNLOCKEDMedium.Image
                Else
                    Me.BackgroundImage = picUNLOCKED.Image
                End If
                m_strTooltip = UnlockedTip
            Case LockState.OnType
                If Me.IconSize = PadlockIconSize.Medium Then
                    Me.BackgroundImage = picONTYPEMedium.Image
                Else
                    Me.BackgroundImage = picONTYPE.Image
                End If
                m_strTooltip = OnTypeTip
            Case LockState.OnInstance
                If Me.IconSize = PadlockIconSize.Medium Then
                    Me.BackgroundImage = picONINSTANCEMedium.Image
                Else
                    Me.BackgroundImage = picONINSTANCE.Image
                End If
                m_strTooltip = OnInstanceTip
            Case LockState.Frozen
                If Me.IconSize = PadlockIconSize.Medium Then
                    Me.BackgroundImage = picFROZENMedium.Image
                Else
                    Me.BackgroundImage = picFROZEN.Image
                End If
                m_strTooltip = FrozenTip
            Case Else
                Throw New NotImplementedException
        End Select

        Me.ToolTip1.SetToolTip(Me, m_strTooltip)


    End Sub

#End Region

#Region "Public Strings - can change if you want tooltips on buttons/spinners to bound by this control"
    ''' <summary>
    ''' These are translated once, when the control is built. A new value only shows after the next
    ''' UpdateDisplay.
    ''' </summary>
    Public UnlockedTip As String = Translator.Translate("Click the padlock to lock the screen to the current type of item.")
    Public OnTypeTip As String = Translator.Translate("The screen is locked to the current TYPE of item.  Click the padlock again to lock to the current PARTICULAR item or set of rows.")
    Public OnInstanceTip As String = Translator.Translate("The screen is locked to the current item or set of rows.  Click the padlock again to freeze the screen..")
    Public FrozenTip As String = Translator.Translate("The screen is frozen.  Click the padlock to unfreeze it.")
#End Region

#Region "Private"
    Private m_strTooltip As String
#End Region

    ''' <summary>
    ''' Handles Click and DoubleClick together because a quick second click arrives as DoubleClick,
    ''' not Click. This keeps every click moving one step.
    ''' </summary>
    Private Sub PadlockMultiStateControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Me.DoubleClick

        Select Case Me.m_enumState

            ' The cycle is Unlocked, OnType, OnInstance, Frozen, then back to Unlocked. If
            ' LockToTypeFirst is False, OnType is skipped.
            Case LockState.Unlocked   'Unlocked
                'User wants it LOCKED to the current type.
                If LockToTypeFirst Then
                    'The user wants to move to ON_TYPE
                    m_enumState = LockState.OnType
                Else
                    'The user does not want to move to ON_TYPE, instead, move to ON_INSTANCE
                    m_enumState = LockState.OnInstance
                End If

            Case LockState.OnType
                'Now your moving the state up from On_Type.  This always moves to On_instance.
                m_enumState = LockState.OnInstance


            Case LockState.OnInstance
                'Next go to FROZEN
                m_enumState = LockState.Frozen

            Case LockState.Frozen
                'Freeze is turned off the Screen.
                m_enumState = LockState.Unlocked

            Case Else
                Throw New NotImplementedException
        End Select

        UpdateDisplay()

        ' Raised only here, after UpdateDisplay, so listeners see the new icon and State. Setting
        ' State in code does not raise it.
        RaiseEvent StateChanged()
    End Sub

    Private Sub PadlockMultiStateControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateDisplay()
    End Sub

    Private Sub PadlockMultiStateControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.ToolTip1.SetToolTip(Me, m_strTooltip)
    End Sub

    Private Sub PadlockMultiStateControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' MouseEnter sets the current tip again, so clearing it here does not lose it.
        Me.ToolTip1.SetToolTip(Me, "")
    End Sub
End Class
End Namespace
