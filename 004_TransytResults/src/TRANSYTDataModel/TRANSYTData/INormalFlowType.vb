' A normal flow entry pairs an integer type code with a PCU flow value.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes
Imports Framework.FrameworkData


Namespace TRANSYTDataModel.TRANSYTData

  Public Interface INormalFlowType
    Inherits Core.IModelObject

    ''' <summary>
    ''' The type is an integer node, not an enumeration, so the valid codes are not fixed by this
    ''' interface.
    ''' </summary>
    ReadOnly Property Type As DataTypes.IntNode
    ReadOnly Property NormalFlow As DataTypes.PcuFlowItem
  End Interface
End Namespace
