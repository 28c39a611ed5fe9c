Public Class ProfileTests

    <Fact>
    Public Sub AppPathIsTheProgramFolder()
        Assert.Equal(Path.GetDirectoryName(GetType(Profile).Assembly.Location) & "\", AppPath())
    End Sub

End Class
