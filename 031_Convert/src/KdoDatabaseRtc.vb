' A database class that turns on utility mode when constructed.
Option Strict Off
Option Explicit On

Friend Class KdoDatabaseRtc
	Inherits Galtarix.IKdoLib.KdoDatabaseClass

    Public Sub New()
        SetUtilityMode(True)
    End Sub

    
End Class
