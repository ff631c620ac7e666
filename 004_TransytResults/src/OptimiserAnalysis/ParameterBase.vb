Imports Framework.DataFileNS

Namespace OptimiserAnalysis
''' <summary>
''' A value of the data file taken into the analyser: the element, found again by its path after
''' the file changes, with its names and schema.
''' </summary>
Public MustInherit Class ParameterBase

  Protected ReadOnly ParameterFile As DataFile
  Private _element As Core.IXmlTextSerializable
  Private ReadOnly _xPath As String

  Sub New(ByVal dataFileIn As DataFile, ByVal xelementIn As Core.IXmlTextSerializable)
    ParameterFile = dataFileIn
    _element = xelementIn
    _xPath = Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetValueXPath(xelementIn)
  End Sub

  Public MustOverride Function Clone() As ParameterBase

  ''' <summary>
  ''' The element at the parameter's path in the file as it now stands.
  ''' </summary>
  <System.ComponentModel.Browsable(False)> _
  Public ReadOnly Property Element() As Core.IXmlTextSerializable
    Get
      Return _element
    End Get
  End Property

  <System.ComponentModel.Browsable(False)> _
  Public ReadOnly Property XPath() As String
    Get
      Return _xPath
    End Get
  End Property

  <System.ComponentModel.Browsable(False)> _
  Public ReadOnly Property XSchemaNode() As SchemaModel.SchemaElement
    Get
      Return _element.Schema
    End Get
  End Property

  ''' <summary>
  ''' The field's name with its units, for example "Mean Max Queue (PCU)".
  ''' </summary>
  <Annotations.LocalisedDisplayName("Name")> _
  Public ReadOnly Property SimpleName() As String
    Get
      Dim units As String = XSchemaNode(ParameterFile).GetUnitsText(XSchemaNode)
      If units = "" Then Return XSchemaNode.DisplayName
      Return String.Format("{0} ({1})", XSchemaNode.DisplayName, units)
    End Get
  End Property

  ''' <summary>
  ''' The field's name after the items it belongs to, for example "Arm 1 - Traffic Stream 1/1 -
  ''' Mean Max Queue (PCU)".
  ''' </summary>
  <Annotations.LocalisedDisplayName("Item")> _
  Public ReadOnly Property DisplayName() As String
    Get
      Dim owner As String = Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(ParameterFile, _element.Parent, True, True)
      If owner = "" Then Return SimpleName
      Return owner & " - " & SimpleName
    End Get
  End Property

  Public Overridable Sub Refresh()
    Dim current As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(ParameterFile.Data, _xPath)
    If current IsNot Nothing Then _element = current
  End Sub

End Class

''' <summary>
''' Moves values between the units the data file keeps and the units it shows them in.
''' </summary>
Friend NotInheritable Class ParameterValueReader

  Private Sub New()
  End Sub

  Public Shared Function ConvertValue(ByVal dataFile As DataFile, ByVal element As Core.IXmlTextSerializable, ByVal value As Double) As Double
    Return element.Schema(dataFile).ToDisplayValue(element, dataFile, value)
  End Function

  Public Shared Function ConvertBackValue(ByVal dataFile As DataFile, ByVal element As Core.IXmlTextSerializable, ByVal value As Double) As Double
    Return element.Schema(dataFile).ToBaseValue(element, dataFile, value)
  End Function

End Class
End Namespace
