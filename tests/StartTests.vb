''' <summary>
''' A newly opened window shows Not Connected, raises no messages and lists nothing.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub J01_StartNotConnected()
        Dim f = Open("MySQL")
        Assert.Equal("Status: Not Connected", f.Label1.Text)
        Assert.Empty(Messages)
        Assert.Empty(f.ListView1.Items)
        Close(f)
    End Sub

End Class
