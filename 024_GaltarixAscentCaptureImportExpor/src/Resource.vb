''' <summary>
''' Friend module, so these constants are visible only within this assembly.
''' </summary>
Friend Module Resource
	'Admin IDOL strings
	Public Const IDS_DATABASE_NOT_INITIALIZED As Integer = 1209
	
End Module
