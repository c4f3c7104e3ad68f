Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds pUMA_RACEur3, which Testnow7 and Button8 read, from pUMA_RACEur5 with the four 重賞
    ''' columns; Jyusyo.MakeJyusyo says what they hold. Errors are reported through Emes.
    ''' </summary>
    Private Sub Testnow19()
        Try
            Jyusyo.MakeJyusyo("PiData.db", "pUMA_RACEur5", "PiData.db", "pUMA_RACEur3")
        Catch ex As Exception
            Emes = ex.Message
        End Try
    End Sub

End Class
