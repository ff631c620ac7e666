' Base for unit converters that supply a forward and a backward formula. It maps ToDisplayValue to
' ConvertForward and ToBaseValue to ConvertBackward, and the data file argument is not used.
Option Strict On
Option Explicit On
Option Compare Binary

Imports Framework.DataFileNS
Imports Core

Namespace FlowRateUnits

    Public MustInherit Class ReversibleUnitConverter
        Inherits DefaultBehaviour.UnitsBase

        Public MustOverride Function ConvertForward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

        Public MustOverride Function ConvertBackward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' The file argument is dropped, so a subclass formula cannot depend on which data file is
        ''' open.
        ''' </summary>
        Public Overrides Function ToBaseValue(ByVal source As IXmlTextSerializable, ByVal file As DataFile, ByVal decIn As Double) As Double

            Return ConvertBackward(source, decIn)

        End Function

        Public Overrides Function ToDisplayValue(ByVal source As IXmlTextSerializable, ByVal file As DataFile, ByVal decIn As Double) As Double

            Return ConvertForward(source, decIn)

        End Function

    End Class

End Namespace
