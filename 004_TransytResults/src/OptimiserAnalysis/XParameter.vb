Imports Framework

Namespace OptimiserAnalysis
''' <summary>
''' An input the analyser varies: its range and step for graphs and scatters, and the value the
''' optimiser settles on. Display properties show values in the file's display units; their
''' unbrowsable twins hold the raw values used in code.
''' </summary>
Public Class XParameter
  Inherits ParameterBase

  Private _min As Double
  Private _max As Double
  Private _step As Double = 1
  Private _optimisedValue As Double

  Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal xelementIn As Core.IXmlTextSerializable)
    MyBase.New(dataFileIn, xelementIn)
    ' The range starts at the value the file holds, so the first graph point is the current one.
    _min = ResultTarget.ReadValue(xelementIn)
    _max = _min
    _optimisedValue = _min
  End Sub

  Public Overrides Function Clone() As ParameterBase
    Return New XParameter(ParameterFile, Element) With {._min = _min, ._max = _max, ._step = _step, ._optimisedValue = _optimisedValue}
  End Function

  <System.ComponentModel.Browsable(False)> _
  Property Min() As Double
    Get
      Return _min
    End Get
    Set(ByVal value As Double)
      _min = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property Max() As Double
    Get
      Return _max
    End Get
    Set(ByVal value As Double)
      _max = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property [Step]() As Double
    Get
      Return _step
    End Get
    Set(ByVal value As Double)
      _step = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)> _
  Property OptimisedValue() As Double
    Get
      Return _optimisedValue
    End Get
    Set(ByVal value As Double)
      _optimisedValue = value
    End Set
  End Property

  <Annotations.LocalisedDisplayName("Min")> _
  Property DisplayMin() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _min)
    End Get
    Set(ByVal value As Double)
      _min = ParameterValueReader.ConvertBackValue(ParameterFile, Element, value)
    End Set
  End Property

  <Annotations.LocalisedDisplayName("Max")> _
  Property DisplayMax() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _max)
    End Get
    Set(ByVal value As Double)
      _max = ParameterValueReader.ConvertBackValue(ParameterFile, Element, value)
    End Set
  End Property

  <Annotations.LocalisedDisplayName("Step")> _
  Property DisplayStep() As Double
    Get
      Return _step
    End Get
    Set(ByVal value As Double)
      _step = value
    End Set
  End Property

  <Annotations.LocalisedDisplayName("Optimised")> _
  ReadOnly Property DisplayOptimisedValue() As Double
    Get
      Return ParameterValueReader.ConvertValue(ParameterFile, Element, _optimisedValue)
    End Get
  End Property

  ''' <summary>
  ''' The values a graph runs, from Min to Max in steps with Max included: Min 0, Max 10 and Step 4
  ''' give 0, 4, 8 and 10, four points.
  ''' </summary>
  <System.ComponentModel.Browsable(False)> _
  ReadOnly Property NoOfPoints() As Integer
    Get
      If _step <= 0 OrElse _max <= _min Then Return 1
      Return CInt(Math.Ceiling((_max - _min) / _step)) + 1
    End Get
  End Property

  <System.ComponentModel.Browsable(False)> _
  ReadOnly Property XElement() As Core.IXmlTextSerializable
    Get
      Return Element
    End Get
  End Property

End Class
End Namespace
