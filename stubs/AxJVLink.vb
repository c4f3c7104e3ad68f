' PLACEHOLDER: to be replaced by the JV-Link stand-in.
Namespace Global.AxJVDTLabLib
    Public Class AxJVLink
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize
        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Function JVInit(sid As String) As Integer
            Return 0
        End Function
        Public Function JVSetUIProperties() As Integer
            Return 0
        End Function
        Public Function JVOpen(dataspec As String, fromtime As String, opt As Integer, ByRef ReadCount As Integer, ByRef DownloadCount As Integer, ByRef LastFileTimeStamp As String) As Integer
            Return 0
        End Function
        Public Function JVGets(ByRef buff As Byte(), size As Integer, ByRef filename As String) As Integer
            Return 0
        End Function
        Public Function JVSkip() As Integer
            Return 0
        End Function
        Public Function JVStatus() As Integer
            Return 0
        End Function
        Public Function JVClose() As Integer
            Return 0
        End Function
        Public Function JVCancel() As Integer
            Return 0
        End Function
    End Class
End Namespace
