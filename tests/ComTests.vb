Public Class ComTests
    <Fact>
    Public Sub FileNameDropsExtension()
        Dim f As String = ""
        FileName("/a/b.c/frame.dat", f)
        Assert.Equal("/a/b.c/frame", f)
    End Sub
End Class
