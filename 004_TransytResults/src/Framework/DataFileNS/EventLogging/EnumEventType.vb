Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes
Imports Framework.FrameworkData


Namespace Framework.DataFileNS.EventLogging

  ''' <summary>
  ''' Better to include this knowlegde here rather than have it intrinsic to the logging interface
  ''' </summary>
  Public Enum EnumEventType
    ''' <summary>
    ''' None sits last, so Run, Save and Comment keep values 0 to 2.
    ''' </summary>
    Run
    Save
    Comment
    None
  End Enum
End Namespace
