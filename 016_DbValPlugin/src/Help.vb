' Opens a help file named after the module, located next to the executing assembly, at a given
' context id through a COM help viewer. ShowAdmin uses Admin.chm and ShowRuntime uses Index.chm.
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Galtarix.KHelpFinder
Imports System.Reflection

Friend Module Help

  Private Sub Show(ByVal moduleName As String, ByVal contextId As Integer)
    Dim moduleAssembly As System.Reflection.Assembly
    moduleAssembly = System.Reflection.Assembly.GetExecutingAssembly()

    Dim moduleFilename As String
    moduleFilename = moduleName & ".chm"

    Dim helpFilepath As String = Path.Combine(Path.GetDirectoryName(moduleAssembly.Location), moduleFilename)
    Dim helpViewer As KChmHlp = New KChmHlpClass()
    helpViewer.ShowHelp(helpFilepath, contextId)

    ' Releases the COM viewer as soon as the help call returns rather than leaving it to garbage
    ' collection.
    Marshal.FinalReleaseComObject(helpViewer)
  End Sub

  Public Sub ShowAdmin(ByVal contextId As Integer)
    Show("Admin", contextId)
  End Sub

  Public Sub ShowRuntime(ByVal contextId As Integer)
    Show("Index", contextId)
  End Sub

End Module
