Imports System.Collections.Specialized

''' <summary>
''' The site paths the user has recently worked with, kept in the user's settings of this
''' assembly.
''' </summary>
Public NotInheritable Class RecentlyUsedPathList

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Removes the path (compared without case) from the list; True when it was listed.
    ''' </summary>
    Public Shared Function Remove(ByVal path As String) As Boolean
        Dim paths As StringCollection = My.Settings.RecentlyUsedPaths
        If paths Is Nothing Then
            Return False
        End If
        Dim listed = paths.Cast(Of String)().Where(Function(p) String.Compare(p, path, StringComparison.OrdinalIgnoreCase) = 0).ToList()
        For Each p In listed
            paths.Remove(p)
        Next
        If listed.Count > 0 Then
            My.Settings.Save()
        End If
        Return listed.Count > 0
    End Function

End Class
