Imports Xunit
Public Class SmokeTests
    <Fact>
    Public Sub DirNameSplits()
        Assert.Equal("c:\a", uf90_manager.Module2.DirName("c:\a\b.txt"))
    End Sub
End Class
