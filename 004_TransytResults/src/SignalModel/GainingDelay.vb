Imports BendContracts
Imports Localisation

Namespace SignalModel
    ''' <summary>
    ''' Represents a phase duration change which causes a phase to gain delay during the stage.
    ''' The most common type of variable which takes this form is an interstage length increase.
    ''' </summary>
    ''' <remarks>For example, if interstage 12 is increased, then the incoming stage gains delay equal to that time, and the outgoing stage loses delay in that time</remarks>
    Class GainingDelay : Inherits PhaseDelayBase

        ''' <summary>
        ''' The length of time that delay is lost relative to the start of the stage.
        ''' </summary>
        ''' <remarks></remarks>
        Private _lengthRelative As Integer

        ''' <summary>
        ''' The length of time that delay in lost absolutely relative to the offset.
        ''' </summary>
        ''' <remarks></remarks>
        Private _lengthAbsolute As Integer
#Region "get/set objects"
        ''' <summary>
        ''' The displacement to the left of the start of the original stage which is due to delay being lost in this delay
        ''' </summary>
        ''' <remarks></remarks>
        Public Property LengthRelative() As Integer
            Get
                Return _lengthRelative
            End Get
            Set(ByVal value As Integer)
                _lengthRelative = value
            End Set
        End Property
        ''' <summary>
        ''' The displacement to the left of zero of the delay
        ''' </summary>
        Public Property LengthAbsolute() As Integer
            Get
                Return _lengthAbsolute
            End Get
            Set(ByVal value As Integer)
                _lengthAbsolute = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Both lengths are read from the xdata's RelativeDelay and AbsoluteDelay at construction
        ''' and are not read again.
        ''' </summary>
        Public Sub New(ByVal xDelayIn As TRANSYTDataModel.TRANSYTData.PhaseDelay)
            MyBase.New(xDelayIn)
            _lengthRelative = XDelay.RelativeDelay.Value
            _lengthAbsolute = XDelay.AbsoluteDelay.Value
        End Sub
        ''' <summary>
        ''' The lengths come before the stage ids here, unlike the base constructor's order.
        ''' </summary>
        Public Sub New(ByVal phaseIn As String, ByVal lengthRelativeIn As Integer, ByVal lengthAbsoluteIn As Integer, ByVal fromStageIn As String, ByVal toStageIn As String)
            MyBase.New(phaseIn, fromStageIn, toStageIn)
            _lengthRelative = lengthRelativeIn
            _lengthAbsolute = lengthAbsoluteIn
        End Sub
        ''' <summary>
        ''' Needs an attached XDelay. The Gaining type makes GetDelayKind map this delay back to
        ''' GainDelay.
        ''' </summary>
        Public Overrides Sub Apply()
            SaveBaseFields()
            XDelay.RelativeDelay.Value = LengthRelative
            XDelay.AbsoluteDelay.Value = LengthAbsolute
            XDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Gaining
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format(Translator.Translate("Gaining Delay Stage {0} to {1} Relative Length: {2} Absolute length: {3}"), FromStage, ToStage, LengthRelative, LengthAbsolute)
        End Function
    End Class
End Namespace
