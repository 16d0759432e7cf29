' Holds shared constants, the lookup manager the runtime class creates on first use, and an
' integer check. IsInteger accepts an optional leading minus followed only by digits, so "-42"
' passes while "+42" and "4.2" fail.
Imports Galtarix.RENLETEC
Imports Galtarix.DBLookup
Imports System.Text.RegularExpressions

Module Globals_Renamed

  Public Const g_strAdminUserName = "Admin"
  Public Const g_strHelpFile As String = "DbvPlug.chm"
  Public Const g_strProject = "DbValPlugin"
  Public g_oLookup As Galtarix.DBLookup.DBLookupMgr

  Public Function IsInteger(ByVal strValue As String) As Boolean
    Return Regex.IsMatch(strValue, "^[-]?\d+$")
  End Function

End Module
