''' <summary>
''' Drives one real Form1 under X the way a person would: toolbar items are pressed with
''' PerformClick, the chart gets its mouse events, and dialogs and message boxes are answered by
''' xdotool. Prints "N passed, N failed" and exits non-zero on a failure.
''' </summary>
Module Harness
    Friend window As Form1
    Friend folder As String
    Private passed, failed As Integer

    <STAThread>
    Function Main() As Integer
        folder = Path.Combine(Path.GetTempPath(), "chroCAL-tests-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        window = New Form1
        window.Show()
        Application.DoEvents()
        For Each test As MethodInfo In GetType(Tests).GetMethods(BindingFlags.Public Or BindingFlags.Static).Where(Function(m) m.GetParameters().Length = 0 And m.ReturnType Is GetType(Void))
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Try
                test.Invoke(Nothing, Nothing)
                passed += 1
                Console.WriteLine("ok    " & test.Name & " (" & watch.ElapsedMilliseconds & " ms)")
            Catch ex As TargetInvocationException
                failed += 1
                Console.WriteLine("FAIL  " & test.Name & ": " & ex.InnerException.ToString())
            End Try
            Application.DoEvents()
        Next
        window.Dispose()
        Directory.Delete(folder, True)
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed = 0, 0, 1)
    End Function

    Sub Check(condition As Boolean, what As String)
        If Not condition Then Throw New Exception(what)
    End Sub

    ''' <summary>A Private field of the window.</summary>
    Function Field(name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(window)
    End Function

    Function CHNOS(mass As Double, k As Integer) As Double
        Return GetType(Form1).GetMethod("CHNOS", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(window, {CSng(mass), k})
    End Function

    ''' <summary>Presses a toolbar item, which must be enabled as a user would see it.</summary>
    Sub Press(item As ToolStripItem)
        Check(item.Enabled, item.Name & " is disabled")
        item.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Picks text from the list of a toolbar combo box, as the mouse does.</summary>
    Sub Pick(box As ToolStripComboBox, text As String)
        box.ComboBox.SelectedIndex = box.Items.IndexOf(text)
        Application.DoEvents()
    End Sub

    Sub Mode(kind As String)
        Pick(window.ToolStripComboBox1, kind)
    End Sub

    ''' <summary>
    ''' Waits in the background for a window named name (a dialog's title, or the OK button of a
    ''' message box), types text into it and presses Return. Call it before the press that opens
    ''' the window; Done waits for it.
    ''' </summary>
    Function Answer(name As String, Optional text As String = "") As Process
        Dim typing As String = If(text = "", "", "xdotool type --delay 2 '" & text & "'; ")
        Return Process.Start("sh", "-c ""timeout 30 xdotool search --sync --onlyvisible --name '" & name & "' >/dev/null; found=$?; sleep 0.5; " & typing & "xdotool key Return; exit $found""")
    End Function

    Sub Done(answer As Process)
        Check(answer.WaitForExit(30000) AndAlso answer.ExitCode = 0, "no window to answer")
    End Sub

    ''' <summary>Picks path in the open dialog of ToolStripButton9.</summary>
    Sub Open(path As String)
        Dim answering As Process = Answer("^Open$", path)
        Press(window.ToolStripButton9)
        Done(answering)
    End Sub

    Sub Mouse(action As String, button As MouseButtons, x As Double, y As Double)
        GetType(Control).GetMethod("OnMouse" & action, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(window.PictureBox1, {New MouseEventArgs(button, 1, CInt(x), CInt(y), 0)})
        Application.DoEvents()
    End Sub

    Sub Drag(button As MouseButtons, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        Mouse("Down", button, x1, y1)
        Mouse("Move", button, x2, y2)
        Mouse("Up", button, x2, y2)
    End Sub

    Function IsDisposed(image As Image) As Boolean
        Try
            Return image.Width < 0
        Catch ex As ArgumentException
            Return True
        End Try
    End Function

    Function Write(name As String, lines As IEnumerable(Of String)) As String
        File.WriteAllLines(folder & name, lines)
        Return folder & name
    End Function
End Module
