' Holds the first runtime plugin instance per ProgID, shared application-wide.
Imports System.Collections.Generic
Module modGlobals

  Public g_oPluginColl As Dictionary(Of String, IValPluginRuntime) = New Dictionary(Of String, IValPluginRuntime)

End Module
