' Contract for getting a batch database by ID and password, and for whether to close it after
' conversion.
Option Strict Off
Option Explicit On

Friend Interface _BatchDatabaseFactory
    
    Function GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase
    Function IsCloseDatabaseAfterConvert() As Boolean
End Interface
