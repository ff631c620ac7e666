' Four vehicle kinds with the values 0 to 3 in declaration order.
Namespace TRANSYTDataModel.Utilities
  Public Enum VehicleType
    Kind0
    Kind1
    Kind2
    Kind3
  End Enum
End Namespace
