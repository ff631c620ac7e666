' A graph whose x axis runs from XMin to XMax in steps of XStep, alongside an allowed x range and
' optional items tied to each axis. The title and axis labels go to GraphBase, and the constructor
' stores everything else as given. Apart from the two active items, every value is read-only after
' construction.
Namespace Graphing
Public Class XYGraph
    Inherits GraphBase

    Private _xMin As Double
    Private _xMax As Double
    Private _xStep As Double
    Private _allowedXMin As Double
    Private _allowedXMax As Double
    Private _xActiveItem As Core.IXmlTextSerializable
    Private _yActiveItem As Core.IXmlTextSerializable
    ''' <summary>
    ''' returns the ActiveItem for the x axis. Will be nothing unless the x axis is being used
    ''' as an ActiveItem
    ''' </summary>
    Public Property XActiveItem As Core.IXmlTextSerializable
        Get
            Return _xActiveItem
        End Get
        Set(ByVal value As Core.IXmlTextSerializable)
            _xActiveItem = value
        End Set
    End Property

    Public Property YActiveItem As Core.IXmlTextSerializable
        Get
            Return _yActiveItem
        End Get
        Set(ByVal value As Core.IXmlTextSerializable)
            _yActiveItem = value
        End Set
    End Property

    Public ReadOnly Property XMin As Double
        Get
            Return _xMin
        End Get
    End Property

    Public ReadOnly Property XMax As Double
        Get
            Return _xMax
        End Get
    End Property

    Public ReadOnly Property XStep As Double
        Get
            Return _xStep
        End Get
    End Property

    Public ReadOnly Property AllowedXMin As Double
        Get
            Return _allowedXMin
        End Get
    End Property

    Public ReadOnly Property AllowedXMax As Double
        Get
            Return _allowedXMax
        End Get
    End Property

    Public ReadOnly Property NoOfPoints As Integer
        Get
            ' Example: XMin 0, XMax 10 and XStep 2.5 give 4 + 1 = 5 points. CInt rounds to the
            ' nearest integer, so XStep 3 gives 3.33, rounded to 3, for 4 points. An XStep of zero
            ' makes the quotient infinite or NaN, and CInt then throws OverflowException.
            Return CInt((XMax - XMin) / XStep) + 1
        End Get
    End Property

    Public Sub New(GraphTitleIn As String, XLabelIn As String, YLabelIn As String, XMinIn As Double, XMaxIn As Double, XStepIn As Double, AllowedXMinIn As Double, AllowedXMaxIn As Double, xActiveItemIn As Core.IXmlTextSerializable, yActiveItemIn As Core.IXmlTextSerializable)
        MyBase.New(GraphTitleIn, XLabelIn, YLabelIn)
        _xActiveItem = xActiveItemIn
        _yActiveItem = yActiveItemIn
        _xMin = XMinIn
        _xMax = XMaxIn
        _xStep = XStepIn
        _allowedXMin = AllowedXMinIn
        _allowedXMax = AllowedXMaxIn
    End Sub

    Public Sub Reset()

    End Sub
End Class
End Namespace
