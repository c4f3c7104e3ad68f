' Form1 (the main window) and FormSU (setup): each data job from its button on the sample data.
Public Class Form1Tests
    <Fact>
    Public Sub StartsWithNoError()
        Clean()
        Dim f As this_move.Form1 = Nothing
        Dim seen = Run(Sub() f = StartMain())
        Assert.Empty(seen)
        Assert.Equal("", DirectCast(Priv(f, "RichTextBox1"), RichTextBox).Text)
        Assert.Equal(9, f.Controls.OfType(Of Button)().Count())
        f.Close()
    End Sub
End Class
