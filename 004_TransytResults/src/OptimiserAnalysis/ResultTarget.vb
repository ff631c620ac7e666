' Holds one result to be targeted, with raw values that the optimiser and scatter sampler read and
' write, and grid-facing twins that convert them. The constructor and Refresh take the current
' model value through ReadValue, which reads only DoubleField and IntNode items. Low and High are
' filled in by sampling, Target and the capture window are set by the user, and Achieved is set by
' the optimiser.
Imports Framework

Namespace OptimiserAnalysis
''' <summary>
''' A model result with a user target, the range seen while sampling, a capture window that filters
''' sampled rows, and the last achieved value. Display properties pass stored values through
''' ParameterValueReader.ConvertValue for the grid. Their unbrowsable twins hold the raw values used in
''' code.
''' </summary>
Public Class ResultTarget
  Inherits ParameterBase

  Private _low As Double = 0
  Private _high As Double = 0
  Private _current As Double = 0
  ''' <summary>
  ''' Used as the series point colour when targets are graphed over time.
  ''' </summary>
  Private _colour As System.Drawing.Color = System.Drawing.Color.Red
  ''' <summary>
  ''' The default window of 0 to 9999 accepts any sampled result in that range; a result outside the
  ''' window drops the whole sampled row.
  ''' </summary>
  Private _captureMin As Double = 0
  Private _captureMax As Double = 9999
  Private _target As Double
  Private _achieved As Double

  ''' <summary>
  ''' The new instance is built on the same data file and element, so its constructor reads Current
  ''' again; the initialiser then overwrites every field, including _current, with this instance's
  ''' values.
  ''' </summary>
  Public Overrides Function Clone() As ParameterBase
    Return New ResultTarget(ParameterFile, Element) With _
     {._low = _low, _
     ._high = _high, _
     ._current = _current, _
     ._target = _target, _
     ._achieved = _achieved, _
     ._colour = _colour, _
     ._captureMin = _captureMin, _
     ._captureMax = _captureMax}
  End Function

  <Annotations.LocalisedDisplayName("Colour")> _
  Property Colour() As System.Drawing.Color
    Get
      Return _colour
    End Get
    Set(ByVal value As System.Drawing.Color)
      _colour = value
    End Set
  End Property

#Region "Values"

#Region "After Optimisation"
  ''' <summary>
  ''' Written by the scatter sampler as the smallest result seen across its samples, with High
  ''' holding the largest.
  ''' </summary>
  <System.ComponentModel.Browsable(False)> _
  Property Low() As Double
    Get
      Return _low
    End Get
    Set(ByVal value As Double)
      _low = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property High() As Double
    Get
      Return _high
    End Get
    Set(ByVal value As Double)
      _high = value
    End Set
  End Property
#End Region

#Region "Before Optimisation"
  <System.ComponentModel.DisplayName("Capture Min")> _
  Property DisplayCaptureMin() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _captureMin)
    End Get
    Set(ByVal value As Double)
      ' The entered value is converted back with ConvertBackValue before it is stored, so the field holds
      ' the same raw units that ReadValue returns and the optimiser compares against.
      value = ParameterValueReader.ConvertBackValue(ParameterFile, Element, value)
      _captureMin = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property CaptureMin() As Double
    Get
      Return _captureMin
    End Get
    Set(ByVal value As Double)
      _captureMin = value
    End Set
  End Property

  <Annotations.LocalisedDisplayName("Capture Max")> _
  Property DisplayCaptureMax() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _captureMax)
    End Get
    Set(ByVal value As Double)
      ' Uses the same conversion pair as DisplayCaptureMin, so the stored maximum stays in raw
      ' units.
      value = ParameterValueReader.ConvertBackValue(ParameterFile, Element, value)
      _captureMax = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property CaptureMax() As Double
    Get
      Return _captureMax
    End Get
    Set(ByVal value As Double)
      _captureMax = value
    End Set
  End Property
#End Region

#End Region

#Region "Read-only Values"
  <Annotations.LocalisedDisplayName("Low")> _
  ReadOnly Property DisplayLow() As Double
    Get
      ' Read-only because the range comes from sampling; the grid shows it converted but cannot
      ' edit it.
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _low)
    End Get
  End Property

  <Annotations.LocalisedDisplayName("High")> _
  ReadOnly Property DisplayHigh() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _high)
    End Get
  End Property

  <Annotations.LocalisedDisplayName("Current")> _
  ReadOnly Property DisplayCurrent() As Double
    Get
      ' Shows the value read from the model at construction or on the last Refresh.
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _current)
    End Get
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property Current() As Double
    Get
      Return _current
    End Get
    Set(ByVal value As Double)
      _current = value
    End Set
  End Property
#End Region

#Region "Targets"
  <Annotations.LocalisedDisplayName("Target")> _
  Property DisplayTarget() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _target)
    End Get
    Set(ByVal value As Double)
      ' Stored raw, so the optimiser's penalty compares Target against raw achieved values.
      value = ParameterValueReader.ConvertBackValue(ParameterFile, Element, value)
      _target = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property Target() As Double
    Get
      Return _target
    End Get
    Set(ByVal value As Double)
      ' A Target of 0 makes the optimiser score the absolute miss instead of a percentage.
      _target = value
    End Set
  End Property
#End Region

  <Annotations.LocalisedDisplayName("Achieved")> _
  ReadOnly Property DisplayAchieved() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _achieved)
    End Get
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property Achieved() As Double
    Get
      Return _achieved
    End Get
    Set(ByVal value As Double)
      ' Set by the optimiser after each scored run and again after its final run.
      _achieved = value
    End Set
  End Property

  Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal xelementIn As Core.IXmlTextSerializable)
    MyBase.New(dataFileIn, xelementIn)
    ' Current is read once here and changes only through Refresh or its setter.
    Current = ReadValue(Element)
  End Sub

  Overrides Sub Refresh()
    MyBase.Refresh()
    Current = ReadValue(Element)
  End Sub

  Shared Function ReadValue(ByVal item As Core.IXmlTextSerializable) As Double
    ' Any other item type, and Nothing, reads as 0, so an unsupported field cannot be told apart
    ' from a true zero.
    If TypeOf item Is DataTypes.DoubleField Then
      Return DirectCast(item, DataTypes.DoubleField).Value
    End If
    If TypeOf item Is DataTypes.IntNode Then
      Return DirectCast(item, DataTypes.IntNode).Value
    End If
    Return 0
  End Function

  Shared Sub WriteValue(ByVal item As Core.IXmlTextSerializable, ByVal value As Double)
    Dim doubleField As DataTypes.DoubleField = TryCast(item, DataTypes.DoubleField)
    If doubleField IsNot Nothing Then
      doubleField.Value = value
    End If
    Dim intNode As DataTypes.IntNode = TryCast(item, DataTypes.IntNode)
    If intNode IsNot Nothing Then
      ' CInt rounds to the nearest integer, with halves going to the even one, so 2.5 writes 2 and
      ' 3.5 writes 4; items of any other type are left unchanged.
      intNode.Value = CInt(value)
    End If
  End Sub

End Class
End Namespace
