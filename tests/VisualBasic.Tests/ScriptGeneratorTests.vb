Imports Xunit

Public Class ScriptGeneratorTests
    <Fact>
    Public Sub Placeholder()
    End Sub
End Class
