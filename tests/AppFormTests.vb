''' <summary>
''' Checks AppForm's startup image, German texts, expert-mode key and help button without a running
''' message loop. Each test runs its body through OnFormThread and shows the form. It then drives
''' the form by calling protected framework methods through reflection, as Windows would on startup,
''' a key press or a click. The assertions read the public controls, and in one case a private
''' field.
''' </summary>
Public Class AppFormTests

    <Fact>
    Public Sub Start_OpensAppFormWithTheBuiltInImage()
        OnFormThread(Sub()
                         Dim app = Global.WindowsApplication1.My.MyProject.Application
                         Dim framework = GetType(WindowsFormsApplicationBase)
                         ' OnCreateMainForm is protected in WindowsFormsApplicationBase, so
                         ' reflection calls it on the program's My application object; it builds
                         ' the startup form and stores it in MainForm, which is read back next.
                         framework.GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
                         Using form As AppForm = Assert.IsType(Of AppForm)(framework.GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app))
                             form.Show()
                             Assert.Equal("SoldesLight16_Patch.sne", form.Text1.Text)
                             Dim bytes = CType(GetType(AppForm).GetField("bytes", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Byte())
                             Assert.Equal(ImageFile(), bytes.Take(61440).ToArray())
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub Load_GivesGermanTextsOnAGermanSystem()
        Dim previous As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The culture is set before the form is built so that its load picks the German texts, and
        ' restored in Finally so later tests see the host's culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            OnFormThread(Sub()
                             Using form As New AppForm()
                                 form.Show()
                                 Assert.Equal({"Beenden", "Starte Update", "Datei laden", "Gewählte Datei", "Hostname oder IP"},
                                              {form.Button_exit.Text, form.Button_update.Text, form.Button_load.Text, form.GroupBox1.Text, form.GroupBox2.Text})
                             End Using
                         End Sub)
        Finally
            Thread.CurrentThread.CurrentCulture = previous
        End Try
    End Sub

    <Fact>
    Public Sub CtrlF10_SwitchesExpertModeOnAndOff()
        OnFormThread(Sub()
                         Using form As New AppForm()
                             form.Show()
                             ' The first Ctrl+F10 switches expert mode on and grows the form from
                             ' 200 to 250 pixels so the MAC button fits inside the client area;
                             ' the second press switches it back.
                             Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F10))
                             Assert.Equal("Achtung: Expertenmodus", form.Text)
                             Assert.Equal(250, form.Height)
                             Assert.True(form.Button_MAC.Bottom <= form.ClientSize.Height)
                             Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F10))
                             Assert.Equal("Soldes Network Updater V1.0", form.Text)
                             Assert.Equal(200, form.Height)
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub HelpButton_OpensHelpForm()
        OnFormThread(Sub()
                         Using form As New AppForm()
                             form.Show()
                             ' This method is what the title bar's help button raises; Single
                             ' fails if no HelpForm or more than one is open, and Using closes the
                             ' one found.
                             Raise(form, "OnHelpButtonClicked", New CancelEventArgs())
                             Using help As HelpForm = Application.OpenForms.OfType(Of HelpForm)().Single()
                                 Assert.True(help.Visible)
                             End Using
                         End Using
                     End Sub)
    End Sub
End Class
