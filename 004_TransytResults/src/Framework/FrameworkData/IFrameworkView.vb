' A saved view is a named model object with flags for default, report use and landscape
' orientation. It also stores the camera position, the look-at point and a 3D switch.
Namespace Framework.FrameworkData


  Public Interface IFrameworkView
    Inherits Core.IModelObject

    ReadOnly Property Name As Framework.DataModel.Types.MetaString
    ReadOnly Property [Default] As DataTypes.BoolDataItem
    ReadOnly Property UseInReports As DataTypes.BoolDataItem
    ReadOnly Property Landscape As DataTypes.BoolDataItem
    ''' <summary>
    ''' Position and LookAt are both vectors. Together with the Camera3D flag they define where the
    ''' view is placed and which point it faces.
    ''' </summary>
    ReadOnly Property Position As Framework.DataModel.Types.MetaVector
    ReadOnly Property LookAt As Framework.DataModel.Types.MetaVector
    ReadOnly Property Camera3D As DataTypes.BoolDataItem
  End Interface

End Namespace
