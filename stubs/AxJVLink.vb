' Stand-in for the JV-Link ActiveX control of the data service's kit (AxJVDTLabLib.AxJVLink), which
' downloads JV-Data and hands it to the program record by record. This one serves the records from
' files in a data folder on this machine.
'
' Data folder: the folder named on the first line of JVDataPath.txt beside the exe (a relative name
' is taken from the exe's folder); without that file, the folder jvdata beside the exe. The control's
' settings dialog, JVSetUIProperties, lets the user choose the folder and writes JVDataPath.txt.
'
' Data files: <kind><time stamp>.txt, for example RACE20190106180000.txt: the kind is a 4-letter data
' kind (RACE race results and entries, DIFN changes, TOKU special entries), the time stamp the 14
' digits yyyyMMddHHmmss of the file. A file is Shift-JIS text, one record per line, each line ending
' with CR LF: RA, SE and TK records in the layout written at the top of JVLink_Stluct.vb; a record of
' another kind (UM, a horse, in the sample DIFN file) has the same 11-byte head and is skipped by the
' program. Other files are not read.
'
' JVOpen(dataspec, fromtime, option, ...): dataspec is one or more kinds written one after another
' (RACEDIFN); fromtime is a time stamp, or "from-to" with two of them. The files of those kinds whose
' time stamp is after from (and not after to) are selected, in time-stamp order:
'   option 1 (normal data): all of them; -1 when there are none.
'   option 2 (this week's data): those of the newest week, stamped within 7 days of the newest one;
'     -1 when there are none.
'   option 3, 4 (setup data, with or without the setup dialog, which this stand-in does not show):
'     all of them; an empty selection is opened as well (ReadCount 0).
' ReadCount is the number of selected files and LastFileTimeStamp the newest time stamp among them
' (the "from" of fromtime when none). Every file of the folder is already on this machine, so nothing
' is left to download: DownloadCount is 0, JVStatus 0, and JVGets never returns -3.
' Error codes: -101 to -103 JVInit sid missing, over 64 bytes or beginning with a space; -111 dataspec
' not made of the kinds above, -112 fromtime, -115 option not valid; -201 JVInit not done; -202 JVOpen
' while a session is open; -203 no open session.

Namespace Global.AxJVDTLabLib
    Public Class AxJVLink
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Private Shared ReadOnly Kinds As String() = {"RACE", "DIFN", "TOKU"}
        Private Inited As Boolean
        ' The session: the selected files, the file being read, its records and the next record.
        Private Files As List(Of String)
        Private FileNo As Integer
        Private Records As List(Of Byte())
        Private RecordNo As Integer

        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private Shared ReadOnly Property SettingFile As String
            Get
                Return IO.Path.Combine(Application.StartupPath, "JVDataPath.txt")
            End Get
        End Property

        ''' <summary>The data folder: the one JVDataPath.txt names, else jvdata beside the exe.</summary>
        Private Shared Function DataFolder() As String
            Dim folder As String = "jvdata"
            If IO.File.Exists(SettingFile) Then folder = IO.File.ReadAllLines(SettingFile)(0).Trim()
            Return IO.Path.Combine(Application.StartupPath, folder)
        End Function

        Public Function JVInit(sid As String) As Integer
            If String.IsNullOrEmpty(sid) Then Return -101
            If System.Text.Encoding.GetEncoding(932).GetByteCount(sid) > 64 Then Return -102
            If sid.StartsWith(" ") Then Return -103
            Inited = True
            Return 0
        End Function

        ''' <summary>The settings dialog: the user picks the data folder. 0 when set, -1 on cancel.</summary>
        Public Function JVSetUIProperties() As Integer
            Using dlg As New FolderBrowserDialog With {.Description = "JV-Dataの保存フォルダ", .SelectedPath = DataFolder()}
                If dlg.ShowDialog() <> DialogResult.OK Then Return -1
                IO.File.WriteAllText(SettingFile, dlg.SelectedPath & vbCrLf)
            End Using
            Return 0
        End Function

        Public Function JVOpen(dataspec As String, fromtime As String, opt As Integer, ByRef ReadCount As Integer, ByRef DownloadCount As Integer, ByRef LastFileTimeStamp As String) As Integer
            If Not Inited Then Return -201
            If Files IsNot Nothing Then Return -202
            If dataspec Is Nothing OrElse dataspec.Length = 0 OrElse dataspec.Length Mod 4 <> 0 Then Return -111
            Dim want As New List(Of String)
            For i As Integer = 0 To dataspec.Length - 1 Step 4
                want.Add(dataspec.Substring(i, 4))
                If Not Kinds.Contains(want.Last()) Then Return -111
            Next
            Dim m = System.Text.RegularExpressions.Regex.Match(If(fromtime, ""), "^(\d{14})(?:-(\d{14}))?$")
            If Not m.Success Then Return -112
            Dim fromStamp As String = m.Groups(1).Value
            Dim toStamp As String = If(m.Groups(2).Success, m.Groups(2).Value, "99999999999999")
            If opt < 1 OrElse opt > 4 Then Return -115

            ' The files of the wanted kinds stamped after from and not after to, keyed by stamp.
            Dim found As New List(Of KeyValuePair(Of String, String))
            For Each f As String In IO.Directory.GetFiles(DataFolder())
                Dim n = System.Text.RegularExpressions.Regex.Match(IO.Path.GetFileName(f), "^([A-Z]{4})(\d{14})\.txt$")
                If n.Success AndAlso want.Contains(n.Groups(1).Value) AndAlso
                    String.CompareOrdinal(n.Groups(2).Value, fromStamp) > 0 AndAlso String.CompareOrdinal(n.Groups(2).Value, toStamp) <= 0 Then
                    found.Add(New KeyValuePair(Of String, String)(n.Groups(2).Value, f))
                End If
            Next
            found = found.OrderBy(Function(x) x.Key, StringComparer.Ordinal).ThenBy(Function(x) x.Value, StringComparer.Ordinal).ToList()
            If opt = 2 AndAlso found.Count > 0 Then
                Dim weekStart As String = DateTime.ParseExact(found.Last().Key, "yyyyMMddHHmmss", Nothing).AddDays(-7).ToString("yyyyMMddHHmmss")
                found = found.Where(Function(x) String.CompareOrdinal(x.Key, weekStart) >= 0).ToList()
            End If
            If found.Count = 0 AndAlso opt <= 2 Then Return -1

            Files = found.Select(Function(x) x.Value).ToList()
            FileNo = 0
            Records = Nothing
            ReadCount = Files.Count
            DownloadCount = 0
            LastFileTimeStamp = If(found.Count > 0, found.Last().Key, fromStamp)
            Return 0
        End Function

        ''' <summary>
        ''' The next record of the session into buff (its bytes, CR LF included) and its byte count; -1
        ''' when a file has been read to its end (filename is that file's name), 0 when all are read.
        ''' </summary>
        Public Function JVGets(ByRef buff As Byte(), size As Integer, ByRef filename As String) As Integer
            If Files Is Nothing Then Return -203
            If FileNo >= Files.Count Then Return 0
            If Records Is Nothing Then
                Records = ReadRecords(Files(FileNo))
                RecordNo = 0
            End If
            filename = IO.Path.GetFileName(Files(FileNo))
            If RecordNo < Records.Count Then
                buff = Records(RecordNo)
                RecordNo += 1
                Return buff.Length
            End If
            FileNo += 1
            Records = Nothing
            Return -1
        End Function

        ''' <summary>A file's records, each with its line end.</summary>
        Private Shared Function ReadRecords(f As String) As List(Of Byte())
            Dim all As Byte() = IO.File.ReadAllBytes(f)
            Dim list As New List(Of Byte())
            Dim start As Integer = 0
            For i As Integer = 0 To all.Length - 1
                If all(i) = 10 OrElse i = all.Length - 1 Then
                    Dim rec(i - start) As Byte
                    Array.Copy(all, start, rec, 0, rec.Length)
                    list.Add(rec)
                    start = i + 1
                End If
            Next
            Return list
        End Function

        ''' <summary>Skips the rest of the current file, its end included: the next read is the next file's first record.</summary>
        Public Function JVSkip() As Integer
            If Files Is Nothing Then Return -203
            FileNo += 1
            Records = Nothing
            Return 0
        End Function

        ''' <summary>How many of the session's DownloadCount files are downloaded: all of them, as there are none.</summary>
        Public Function JVStatus() As Integer
            If Files Is Nothing Then Return -203
            Return 0
        End Function

        Public Function JVClose() As Integer
            Files = Nothing
            Records = Nothing
            Return 0
        End Function

        ''' <summary>Stops the running session: it reads no more, and JVGets answers -203 until the next JVOpen.</summary>
        Public Function JVCancel() As Integer
            Files = Nothing
            Records = Nothing
            Return 0
        End Function
    End Class
End Namespace
