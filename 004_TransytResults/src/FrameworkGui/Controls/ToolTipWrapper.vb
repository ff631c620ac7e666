' Drives a native tooltip window owned by a Windows Forms control, describing the owner with a
' single ToolInfo held in the field info. Create makes the window and must run before Show or
' Hide, which throw otherwise. Show registers the tool, sets title and tracking position, and
' activates tracking. Hide deactivates the tool and deletes it, and Destroy or Dispose closes the
' window. The shared helpers copy ToolInfo into a freshly allocated unmanaged buffer for each
' message and free it afterwards; the shown flag and tooltipHandle record the current state.
Imports System.Runtime.InteropServices

Namespace FrameworkGui.Controls
Friend Class ToolTipWrapper
    Implements IDisposable
    Private Const WS_POPUP As Integer = &H80000000
    Private Const TTS_BALLOON As Integer = 64
    Private Const TTS_NOPREFIX As Integer = 2
    Private Const TTS_ALWAYSTIP As Integer = 1
    Private Const CW_USEDEFAULT As Integer = &H80000000
    Private Const WM_USER As Integer = 1024
    Private Const SWP_NOSIZE As Integer = 1
    Private Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOACTIVATE As Integer = 16
    Private Const WS_EX_TOPMOST As Integer = 8
    Private Const TTF_TRANSPARENT As Integer = 256
    Private Const TTF_TRACK As Integer = 32
    Private Const TTF_ABSOLUTE As Integer = 128
    ''' <summary>
    ''' Reads the control's current tool data into info, passes it to modify, then writes the info
    ''' that modify returns back through the same buffer.
    ''' </summary>
    Friend Sub ModifyToolInfo(ByVal modify As Func(Of ToolInfo, ToolInfo))
        ' The buffer is sized from info.Size, which the constructor sets. If modify throws, info
        ' keeps what was read from the control and nothing is written back.
        Dim ptr As IntPtr = IntPtr.Zero
        Try
            ' Allocate the memory on the unmanaged heap
            ptr = Marshal.AllocHGlobal(Me.info.Size)
            ' Copy the managed structure to unmanaged memory of the unmanaged heap
            Marshal.StructureToPtr(Of ToolInfo)(Me.info, ptr, False)
            ' Get the current toolinfo from the control
            ToolTipWrapper.SendMessage(Me.tooltipHandle, 1077, 0, ptr)
            ' Convert the unmanaged memory back to a managed struct
            Me.info = DirectCast(Marshal.PtrToStructure(ptr, GetType(ToolInfo)), ToolInfo)
            ' Invoke the caller specified action on the structure
            Me.info = modify(Me.info)
            ' Copy the managed structure to unmanaged memory of the unmanaged heap
            Marshal.StructureToPtr(Of ToolInfo)(Me.info, ptr, False)
            ' Set the new tooltip information into the control
            ToolTipWrapper.SendMessage(Me.tooltipHandle, 1078, 0, ptr)
        Finally
            ' Free the allocated HGlobal
            Marshal.FreeHGlobal(ptr)
        End Try
    End Sub
    ''' <summary>
    ''' The owner's handle and bounds are copied once here, so later moves or resizes of the owner
    ''' are not reflected in info.
    ''' </summary>
    Public Sub New(ByVal owner As Windows.Forms.Control)
        Me.ownerControl = owner
        Me.info.Size = Marshal.SizeOf(GetType(ToolInfo))
        Me.info.Flags = 288
        Me.info.Hwnd = Me.ownerControl.Handle
        Me.info.Bounds = Me.ownerControl.Bounds
    End Sub
    ''' <summary>
    ''' Guard used by Show and Hide; a zero handle means Create hasn't run or Destroy has already
    ''' run.
    ''' </summary>
    Private Sub EnsureCreated()
        If IntPtr.Zero = Me.tooltipHandle Then
            Throw New ApplicationException("The control is not created, or is already destroyed.")
        End If
    End Sub
    ''' <summary>
    ''' Calling Create again destroys the existing window first, so each wrapper owns at most one
    ''' native window. Its parent is the owner's handle. Failure of either the creation or the
    ''' positioning call with hwndTopmost throws a Win32Exception. AutoPopDelay is read only here,
    ''' so a later change needs another Create.
    ''' </summary>
    Public Sub Create()
        If IntPtr.Zero <> Me.tooltipHandle Then
            Me.Destroy()
        End If
        Me.tooltipHandle = ToolTipWrapper.CreateWindowEx(8, "tooltips_class32", String.Empty, -2147483581, Integer.MinValue, Integer.MinValue, Integer.MinValue, Integer.MinValue, Me.ownerControl.Handle, 0, 0, 0)
        If IntPtr.Zero = Me.tooltipHandle Then
            Throw New System.ComponentModel.Win32Exception()
        End If
        If Not ToolTipWrapper.SetWindowPos(Me.tooltipHandle, Me.hwndTopmost, 0, 0, 0, 0, 19) Then
            Throw New System.ComponentModel.Win32Exception()
        End If
        ToolTipWrapper.SetDelayTime(Me.tooltipHandle, Me.AutoPopDelay)
    End Sub
    ''' <summary>
    ''' Reports False whenever no window exists, whatever the shown flag holds.
    ''' </summary>
    Public ReadOnly Property Visible As Boolean
        Get
            Return If(IntPtr.Zero = Me.tooltipHandle, False, Me.shown)
        End Get
    End Property
    ''' <summary>
    ''' A new text is sent at once only while visible. Otherwise it stays in info and is sent along
    ''' with info at the next Show.
    ''' </summary>
    Public Property Text As String
        Get
            Return Me.info.Text2
        End Get
        Set(value As String)
            Me.info.Text2 = value
            If Me.Visible Then
                ToolTipWrapper.SetToolInfo(Me.tooltipHandle, Me.info)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Location is in the owner's client coordinates and is converted to screen coordinates. Title
    ''' and Icon are read at every Show. A tip that is already shown is hidden first so the tool is
    ''' registered afresh.
    ''' </summary>
    Public Sub Show(ByVal location As Point)
        Me.EnsureCreated()
        If Me.shown Then
            Me.Hide()
        End If
        If Not ToolTipWrapper.GetToolInfo(Me.tooltipHandle, Me.info) Then
            Throw New ApplicationException("Unable to register the tooltip")
        End If
        ToolTipWrapper.SetTitle(Me.tooltipHandle, Me.Icon, Me.Title)
        ToolTipWrapper.SetTrackPosition(Me.tooltipHandle, Me.ownerControl.PointToScreen(location))
        ToolTipWrapper.TrackActivate(Me.tooltipHandle, True, Me.info)
        Me.shown = True
    End Sub
    ''' <summary>
    ''' Does nothing when not shown but still throws when no window exists. Because the tool is
    ''' deleted here, the next Show must register it again.
    ''' </summary>
    Public Sub Hide()
        Me.EnsureCreated()
        If Me.shown Then
            ToolTipWrapper.TrackActivate(Me.tooltipHandle, False, Me.info)
            ToolTipWrapper.DeleteTool(Me.tooltipHandle, Me.info)
            Me.shown = False
        End If
    End Sub
    ''' <summary>
    ''' Returns at once when there is no window, so a Dispose after Destroy, or a repeated Destroy,
    ''' does nothing.
    ''' </summary>
    Public Sub Destroy()
        If IntPtr.Zero = Me.tooltipHandle Then
            Return
        End If
        If Me.shown Then
            Me.Hide()
        End If
        ToolTipWrapper.DestroyWindow(Me.tooltipHandle)
        Me.tooltipHandle = IntPtr.Zero
    End Sub
    Private Sub System_IDisposable_Dispose() Implements IDisposable.Dispose
        Me.Destroy()
    End Sub

    <DllImport("user32.dll", EntryPoint:="CreateWindowEx")> Private Shared Function CreateWindowEx(ByVal exStyle As Integer, ByVal className As String, ByVal windowName As String, ByVal style As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal parent As IntPtr, ByVal menu As Integer, ByVal instance As Integer, ByVal param As Integer) As IntPtr

    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowPos")> Private Shared Function SetWindowPos(ByVal hwnd As IntPtr, ByVal insertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal flags As Integer) As Boolean

    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")> Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer

    End Function

    <DllImport("user32.dll", EntryPoint:="DestroyWindow")> Private Shared Function DestroyWindow(ByVal hwnd As IntPtr) As Integer

    End Function
    '
    ' Static calls which make up the managed interop wrapper
    '
    Friend Shared Function SetTitle(ByVal hwnd As IntPtr, ByVal icon As System.Windows.Forms.ToolTipIcon, ByVal title As String) As Integer
        Dim retVal = 0
        Dim ptr As IntPtr = IntPtr.Zero
        Try
            ptr = Marshal.StringToHGlobalUni(title)
            retVal = ToolTipWrapper.SendMessage(hwnd, 1057, CInt(icon), ptr)
        Finally
            If IntPtr.Zero <> ptr Then
                Marshal.FreeHGlobal(ptr)
                ptr = IntPtr.Zero
            End If
        End Try
        Return retVal
    End Function


    ''' <summary>
    ''' Marshals a fresh copy of the structure for each message. DestroyStructure releases the
    ''' unmanaged Text2 string that StructureToPtr allocated, before the buffer itself is freed.
    ''' </summary>
    Friend Shared Function SendStructMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal toolInfoValue As ToolTipWrapper.ToolInfo) As Integer
        Dim retVal = 0
        Dim ptr As IntPtr = IntPtr.Zero
        Try
            ptr = Marshal.AllocHGlobal(toolInfoValue.Size)
            Marshal.StructureToPtr(Of ToolInfo)(toolInfoValue, ptr, False)
            retVal = ToolTipWrapper.SendMessage(hwnd, msg, wParam, ptr)
            Marshal.DestroyStructure(Of ToolInfo)(ptr)
        Finally
            If IntPtr.Zero <> ptr Then
                Marshal.FreeHGlobal(ptr)
                ptr = IntPtr.Zero
            End If
        End Try
        Return retVal
    End Function


    Friend Shared Function GetToolInfo(ByVal hwnd As IntPtr, ByVal toolInfoValue As ToolInfo) As Boolean
        ' Any nonzero result counts as success.
        Return [Convert].ToBoolean(ToolTipWrapper.SendStructMessage(hwnd, 1074, 0, toolInfoValue))
    End Function


    Friend Shared Sub DeleteTool(ByVal hwnd As IntPtr, ByVal toolInfoValue As ToolInfo)
        ToolTipWrapper.SendStructMessage(hwnd, 1075, 0, toolInfoValue)
    End Sub


    Friend Shared Sub SetToolInfo(ByVal hwnd As IntPtr, ByVal toolInfoValue As ToolInfo)
        ToolTipWrapper.SendStructMessage(hwnd, 1081, 0, toolInfoValue)
    End Sub


    Friend Shared Sub TrackActivate(ByVal hwnd As IntPtr, ByVal activate As Boolean, ByVal toolInfoValue As ToolInfo)
        ' True is sent as 1 and False as 0.
        ToolTipWrapper.SendStructMessage(hwnd, 1041, [Convert].ToInt32(activate), toolInfoValue)
    End Sub


    ''' <summary>
    ''' Packs X into the low 16 bits and Y into the high 16 bits; for example, X=10 and Y=20 give 10
    ''' Or (20 &lt;&lt; 16) = 1310730. Each coordinate is masked to 16 bits, so -1 becomes
    ''' &amp;HFFFF.
    ''' </summary>
    Friend Shared Function MakeLParam(ByVal location As Point) As IntPtr
        Dim loWord As Integer = location.X And &HFFFF
        loWord = loWord Or ((location.Y And &HFFFF) << 16)
        Return New IntPtr(loWord)
    End Function


    Friend Shared Sub SetTrackPosition(ByVal hwnd As IntPtr, ByVal location As Point)
        ToolTipWrapper.SendMessage(hwnd, 1042, 0, ToolTipWrapper.MakeLParam(location))
    End Sub


    ''' <summary>
    ''' The delay travels as lParam.
    ''' </summary>
    Friend Shared Function SetDelayTime(ByVal hwnd As IntPtr, ByVal delay As Integer) As Integer
        Return ToolTipWrapper.SendMessage(hwnd, 1027, 2, New IntPtr(delay))
    End Function
    ''' <summary>
    ''' Fields are laid out sequentially in this exact order for the native call; the Bounds
    ''' property adds nothing to that layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure ToolInfo
        Public Size As Integer
        Public Flags As Integer
        Public Hwnd As IntPtr
        Public Id As IntPtr
        ''' <summary>
        ''' Stored as edges rather than size. For example, Rectangle(10,20,30,40) is stored as Left
        ''' 10, Top 20, Right 40, Bottom 60, and reading Bounds turns it back into width 30 and
        ''' height 40.
        ''' </summary>
        Private coords As RectangleCoords
        Public Property Bounds As Rectangle
            Get
                Return New Rectangle(Me.coords.Left, Me.coords.Top, Me.coords.Right - Me.coords.Left, Me.coords.Bottom - Me.coords.Top)
            End Get
            Set(value As Rectangle)
                Me.coords.Left = value.Left
                Me.coords.Top = value.Top
                Me.coords.Right = value.Right
                Me.coords.Bottom = value.Bottom
            End Set
        End Property
        Public Instance As IntPtr
        ''' <summary>
        ''' Marshaled as a pointer to a string in the structure's platform character set.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPTStr)> Public Text2 As String
        Public LParam As UInteger
    End Structure
    ''' <summary>
    ''' Insert-after handle passed to SetWindowPos when the window is created.
    ''' </summary>
    Private hwndTopmost As New IntPtr(-1)
    ''' <summary>
    ''' Zero means no native window exists; Create sets it and Destroy clears it.
    ''' </summary>
    Private tooltipHandle As IntPtr = IntPtr.Zero
    Public AutoPopDelay As Integer = 200
    Private info As New ToolInfo
    Private ReadOnly ownerControl As Windows.Forms.Control
    Public Title As String
    Public Icon As ToolTipIcon
    ''' <summary>
    ''' True between a successful Show and the next Hide; it drives Visible and the re-hide in Show
    ''' and Destroy.
    ''' </summary>
    Private shown As Boolean = False
    ''' <summary>
    ''' Native rectangle of four Integer edges, kept in the order Left, Top, Right, Bottom.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode, Pack:=1)> Private Structure RectangleCoords
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
End Class
End Namespace
