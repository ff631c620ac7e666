Imports Localisation
Imports BendContracts

Namespace SignalModel
    ''' <summary>
    ''' Represents a phase duration change which causes a phase to lose delay during the stage, with no re-appearance of delay in the display.
    ''' </summary>
    ''' <remarks>For example, if the start of green for phase 1 or end of green for phase 2 is moved during a stage, the delay for these phases 
    ''' will decrease during the stage (although end of green reappears in the next cycle).  Similarly, advancing the start of green/end of green
    ''' for these phases will increase the effective length in stages.</remarks>
    Class LosingDelay : Inherits PhaseDelayBase
        ''' <summary>
        ''' The total length of time that the delay is lost for.
        ''' </summary>
        ''' <remarks></remarks>
        Private _length As Integer
#Region "get/set objects"
        ''' <summary>
        ''' The total length of time that the delay is lost for.
        ''' </summary>
        Public Property Length() As Integer
            Get
                Return _length
            End Get
            Set(ByVal value As Integer)
                _length = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' The length is read from RelativeDelay. AbsoluteDelay is ignored for losing delays.
        ''' </summary>
        Public Sub New(ByVal xDelayIn As TRANSYTDataModel.TRANSYTData.PhaseDelay)
            MyBase.New(xDelayIn)
            _length = XDelay.RelativeDelay.Value
        End Sub
        Public Sub New(ByVal phaseIn As String, ByVal lengthIn As Integer, ByVal fromStageIn As String, ByVal toStageIn As String)
            MyBase.New(phaseIn, fromStageIn, toStageIn)
            _length = lengthIn
        End Sub
        ''' <summary>
        ''' Needs an attached XDelay. AbsoluteDelay is always written as 0, and the Losing type
        ''' makes GetDelayKind map this delay back to LoseDelay.
        ''' </summary>
        Public Overrides Sub Apply()
            SaveBaseFields()
            XDelay.RelativeDelay.Value = Length
            XDelay.AbsoluteDelay.Value = 0
            XDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Losing
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format(Translator.Translate("Losing Delay Stage {0} to {1} Length: {2}"), FromStage, ToStage, Length)
        End Function
    End Class
End Namespace
