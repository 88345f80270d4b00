' The forms in these tests share the test host's message queue, and the tests that bind port
' 5432 must not overlap: no two tests run at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module FormTesting

    ''' <summary>
    ''' The built-in image as the file that My Project/Resources.resx reads.
    ''' </summary>
    Function ImageFile() As Byte()
        Return File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(GetType(FormTesting).Assembly.Location), "SoldesLight16_Patch.sne"))
    End Function

    ''' <summary>
    ''' Runs a test with the Windows Forms synchronization context that Application.Run gives the
    ''' program, so that BackgroundWorker completions come back to the form's thread.
    ''' </summary>
    Sub OnFormThread(ByVal test As Action)
        Dim previous As SynchronizationContext = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            test()
        Finally
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the form's messages, as its message loop would, until done or the seconds are up.
    ''' </summary>
    Sub Pump(ByVal done As Func(Of Boolean), ByVal seconds As Integer)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < deadline
            Application.DoEvents()
            Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Raises a form's event as Windows does, through its protected On... method.
    ''' </summary>
    Sub Raise(ByVal form As Form, ByVal method As String, ByVal e As EventArgs)
        GetType(Form).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {e})
    End Sub
End Module
