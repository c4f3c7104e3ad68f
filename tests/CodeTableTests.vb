' The code table (clsCodeConv over CodeTable.csv beside the exe) as the program loads it.
Public Class CodeTableTests
    <Fact>
    Public Sub GivesNameOfKnownCodeAndBlankForUnknown()
        Clean()
        Dim f As this_move.Form1 = Nothing
        Run(Sub() f = StartMain())
        Dim conv As Object = Priv(f, "objCodeConv")
        Assert.Equal("東京", conv.GetCodeName("2001", "05", "3"))
        Assert.Equal("", conv.GetCodeName("2001", "99", "3"))
        f.Close()
    End Sub
End Class
