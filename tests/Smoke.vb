Public Class Smoke
    <Fact>
    Sub Runs()
        Assert.True(True)
    End Sub
End Class
