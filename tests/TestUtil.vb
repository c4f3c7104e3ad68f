' Helpers for the tests: the exe folder's state, answering the program's modal dialogs as a user
' would, and reaching the forms' private members. The tests run from the output folder, which holds
' this_move.exe, CodeTable.csv and the sample data (jvdata), as the program's own folder does.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestUtil
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>Caption and text ("caption: text") of every dialog answered since the last Run.</summary>
    Public ReadOnly Dialogs As New List(Of String)

    Private SetUpMade As Boolean

    ''' <summary>Removes what earlier runs left in the exe folder, so a test starts as on a fresh folder.</summary>
    Public Sub Clean()
        Directory.SetCurrentDirectory(Folder)
        For Each pattern In {"*.db", "*.db-wal", "*.db-shm", "*lftime.xml", "Pickcsv/*.csv", "*.sheet*.csv"}
            Dim dir = Path.Combine(Folder, Path.GetDirectoryName(pattern))
            For Each f In Directory.GetFiles(dir, Path.GetFileName(pattern))
                File.Delete(f)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs act on this thread while a timer answers each MessageBox with answer (recording it in
    ''' Dialogs).
    ''' </summary>
    Public Function Run(act As Action, Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        Dialogs.Clear()
        Using closer As New Timer With {.Interval = 50}
            AddHandler closer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form).ToList()
                        If f.GetType().Name.Contains("MessageBox") AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None Then
                            Dim fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            Dialogs.Add(f.Text & ": " & If(fi Is Nothing, "", CStr(fi.GetValue(f))))
                            f.DialogResult = answer
                        End If
                    Next
                End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return Dialogs
    End Function

    ''' <summary>Runs action on the first shown form of type T (one that a handler opens modally).</summary>
    Public Sub WhenOpen(Of T As Form)(action As Action(Of Form))
        Dim poll As New Timer With {.Interval = 100}
        AddHandler poll.Tick,
            Sub()
                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                If f Is Nothing Then Return
                poll.Dispose()
                action(f)
            End Sub
        poll.Start()
    End Sub

    ''' <summary>A private field or property of obj.</summary>
    Public Function Priv(obj As Object, name As String) As Object
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim t = obj.GetType()
        Do While t IsNot Nothing
            Dim fi = t.GetField(name, flags)
            If fi IsNot Nothing Then Return fi.GetValue(obj)
            Dim pi = t.GetProperty(name, flags)
            If pi IsNot Nothing Then Return pi.GetValue(obj)
            t = t.BaseType
        Loop
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>Sets a private field of obj.</summary>
    Public Sub SetPriv(obj As Object, name As String, value As Object)
        obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(obj, value)
    End Sub

    ''' <summary>Calls a private method of obj.</summary>
    Public Function CallPrivate(obj As Object, name As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ''' <summary>Clicks the named button or menu item of a shown form, as a user does.</summary>
    Public Sub Click(form As Form, name As String)
        Dim c = Priv(form, name)
        If TypeOf c Is ToolStripItem Then DirectCast(c, ToolStripItem).PerformClick() Else DirectCast(c, Button).PerformClick()
    End Sub

    ''' <summary>Form1 as the program starts it: created, shown, its Load run.</summary>
    Public Function StartMain() As this_move.Form1
        Dim f As New this_move.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' JVData.db and lftime.xml as the program's own setup (設定 > セットアップ) makes them from the
    ''' sample data; made once, then copied from a saved set.
    ''' </summary>
    Public Sub SetUpData()
        Clean()
        Dim saved = Path.Combine(Folder, "setup-saved")
        If Not SetUpMade Then
            If Directory.Exists(saved) Then Directory.Delete(saved, True)
            Dim main = StartMain()
            WhenOpen(Of this_move.FormSU)(Sub(su)
                                              Click(su, "setup")
                                              su.Close()
                                          End Sub)
            Run(Sub() Click(main, "mnuConfSU"))
            main.Close()
            Directory.CreateDirectory(saved)
            File.Copy("JVData.db", Path.Combine(saved, "JVData.db"))
            File.Copy("lftime.xml", Path.Combine(saved, "lftime.xml"))
            SetUpMade = True
        End If
        File.Copy(Path.Combine(saved, "JVData.db"), "JVData.db", True)
        File.Copy(Path.Combine(saved, "lftime.xml"), "lftime.xml", True)
    End Sub

    ''' <summary>The single value of a query on a database file of the exe folder.</summary>
    Public Function Scalar(db As String, sql As String) As Object
        Using con As New SQLiteConnection("Data Source=" & db)
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Module
