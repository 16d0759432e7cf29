' Declares an enumeration with one member, ValidFlag, whose value is 1.
Namespace Galtarix.Capture.SDK.Workflow
Public Enum FeatureSupportedEnum
    ValidFlag = 1
End Enum
End Namespace
