' PLACEHOLDER: to be replaced by the code table stand-in.
Public Class clsCodeConv
    Public FileName As String
    Public Function GetCodeName(a As String, b As String, c As Integer) As String
        Return ""
    End Function
End Class
