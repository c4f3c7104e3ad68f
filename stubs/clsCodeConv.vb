' Stands in for clsCodeConv, the code-table class of the data service's software kit.
' GetCodeName reads the CSV named by FileName (UTF-8; each line: table number, code, then the
' names for columns 1 to 3) and returns the name of that code in the column asked for, or ""
' for a code the table does not hold. Codes from the records keep their padding, so they are
' compared trimmed.
Public Class clsCodeConv
    Public FileName As String
    Private names As Dictionary(Of String, String())

    Public Function GetCodeName(codeNo As String, code As String, column As String) As String
        If names Is Nothing Then
            names = New Dictionary(Of String, String())
            For Each line As String In System.IO.File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
                Dim f() As String = line.Split(","c)
                names(f(0) & "," & f(1)) = f
            Next
        End If
        Dim row() As String = Nothing
        If Not names.TryGetValue(codeNo & "," & code.Trim(), row) Then Return ""
        Return row(CInt(column) + 1)
    End Function
End Class
