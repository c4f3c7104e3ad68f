' Stands in for Excel, the host program that Form3.Testnow7, Form5.Testnow7 and Form5.Testnow7b
' reach through CreateObject("Excel.Application") and late binding. Only the members they call
' are here. A book keeps its cells in memory; making the application Visible shows the books the
' only way it can here: sheet 1 of each open book is written beside the exe as BookN.sheet1.csv
' (N = 1, 2, ... in the order the books were added), UTF-8, every value in double quotes.
Namespace Excel

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        Public Property DisplayAlerts As Boolean = True
        Private shown As Boolean

        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                shown = value
                If Not value Then Return
                For n As Integer = 1 To Workbooks.Books.Count
                    Workbooks.Books(n - 1).WorkSheets(1).WriteCsv(IO.Path.Combine(Global.System.Windows.Forms.Application.StartupPath, "Book" & n & ".sheet1.csv"))
                Next
            End Set
        End Property

        ' The books are closed unsaved.
        Public Sub Quit()
            Workbooks.Books.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Books As New List(Of Workbook)

        Public Function Add() As Workbook
            Dim book As New Workbook
            Books.Add(book)
            Return book
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly sheets As New List(Of Worksheet) From {New Worksheet}

        Public Function WorkSheets(index As Integer) As Worksheet
            Return sheets(index - 1)
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        ' Every cell of the sheet.
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        ' The rectangle that spans both ranges, whichever corner each one is.
        Public Function Range(cell1 As Range, cell2 As Range) As Range
            Return New Range(Me, Math.Min(cell1.Row1, cell2.Row1), Math.Min(cell1.Col1, cell2.Col1), Math.Max(cell1.Row2, cell2.Row2), Math.Max(cell1.Col2, cell2.Col2))
        End Function

        Public ReadOnly Property UsedRange As Range
            Get
                If Values.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, Values.Keys.Min(Function(k) k.Item1), Values.Keys.Min(Function(k) k.Item2), Values.Keys.Max(Function(k) k.Item1), Values.Keys.Max(Function(k) k.Item2))
            End Get
        End Property

        Friend Sub WriteCsv(path As String)
            Dim used As Range = UsedRange
            Using w As New IO.StreamWriter(path, False, Text.Encoding.UTF8)
                For r As Integer = used.Row1 To used.Row2
                    Dim fields As New List(Of String)
                    For c As Integer = used.Col1 To used.Col2
                        Dim v As Object = Nothing
                        Values.TryGetValue(Tuple.Create(r, c), v)
                        fields.Add("""" & Convert.ToString(v).Replace("""", """""") & """")
                    Next
                    w.Write(String.Join(",", fields) & vbCrLf)
                Next
            End Using
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        Public Property NumberFormatLocal As Object
        Public ReadOnly Property Borders As New Borders

        Friend Sub New(sheet As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.Sheet = sheet : Me.Row1 = row1 : Me.Col1 = col1 : Me.Row2 = row2 : Me.Col2 = col2
        End Sub

        ' The cell at (row, column), counted from the range's top-left cell.
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Range
            Get
                Return New Range(Sheet, Row1 + row - 1, Col1 + column - 1, Row1 + row - 1, Col1 + column - 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, Col1, 1048576, Col2)
            End Get
        End Property

        ' Column widths mean nothing in the CSV the sheet is shown as.
        Public Sub AutoFit()
        End Sub

        ' The value of the top-left cell. A 2-D array fills the range from its first element; cells
        ' beyond the array get #N/A, as in Excel. Any other value goes into every cell.
        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                Sheet.Values.TryGetValue(Tuple.Create(Row1, Col1), v)
                Return v
            End Get
            Set(v As Object)
                Dim a As Array = TryCast(v, Array)
                For r As Integer = Row1 To Row2
                    For c As Integer = Col1 To Col2
                        Dim x As Object = v
                        If a IsNot Nothing Then
                            If r - Row1 > a.GetUpperBound(0) - a.GetLowerBound(0) OrElse c - Col1 > a.GetUpperBound(1) - a.GetLowerBound(1) Then
                                x = "#N/A"
                            Else
                                x = a.GetValue(a.GetLowerBound(0) + r - Row1, a.GetLowerBound(1) + c - Col1)
                            End If
                        End If
                        Sheet.Values(Tuple.Create(r, c)) = x
                    Next
                Next
            End Set
        End Property
    End Class

    Public Class Borders
        Public Property LineStyle As Object
    End Class

End Namespace
