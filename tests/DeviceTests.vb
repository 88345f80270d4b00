Public Class DeviceTests

    ''' <summary>
    ''' Runs a test against the stand-in device on loopback port 5432.
    ''' </summary>
    Private Shared Sub WithDevice(ByVal test As Action(Of DeviceStandIn.Device))
        Dim device As New DeviceStandIn.Device()
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 5432))
            ' Serve loops on Receive without end; disposing the client when Using ends makes
            ' Receive throw, which ends the task.
            Tasks.Task.Run(Sub() device.Serve(udp))
            OnFormThread(Sub() test(device))
        End Using
    End Sub

    ''' <summary>
    ''' Shows the form, puts loopback into the host field and clicks the button, until the run ends.
    ''' </summary>
    Private Shared Sub RunOnLoopback(ByVal form As AppForm, ByVal button As Button)
        form.Show()
        form.TextBox_hostname.Text = "127.0.0.1"
        button.PerformClick()
        ' Waits at most 60 seconds, so a run that never re-enables the exit button fails the
        ' following assertions instead of hanging the test.
        Pump(Function() form.Button_exit.Enabled, 60)
    End Sub

    <Fact>
    Public Sub StartUpdate_WritesAndVerifiesTheBuiltInImage()
        WithDevice(Sub(device)
                       Using form As New AppForm()
                           ' The second run starts while the first run's receiver still waits.
                           For run As Integer = 1 To 2
                               RunOnLoopback(form, form.Button_update)
                               Assert.Equal("Gerät wurde neu gestartet, Update erfolgreich", form.Text2.Text)
                               Assert.Equal(Color.LawnGreen, form.Text2.BackColor)
                               ' Flash holds 61440 bytes, so this equality also needs the image
                               ' file to be exactly that long.
                               Assert.Equal(ImageFile(), device.Flash)
                           Next
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub WriteMac_WritesTheSixBytesAndTheMarker()
        WithDevice(Sub(device)
                       Using form As New AppForm(), warningCloser As New System.Windows.Forms.Timer() With {.Interval = 200}
                           ' An empty field gives a modal warning, closed here as a user would, and
                           ' nothing more.
                           AddHandler warningCloser.Tick, Sub() Application.OpenForms.OfType(Of Form)().Where(Function(open) open IsNot form).ToList().ForEach(Sub(open) open.Close())
                           ' The timer ticks on the form thread while RunOnLoopback pumps, closing
                           ' each open form other than AppForm, which ends the warning's modal
                           ' loop.
                           warningCloser.Start()
                           form.TextBox_MAC.Text = ""
                           RunOnLoopback(form, form.Button_MAC)
                           Assert.Equal("", form.Text2.Text)
                           form.TextBox_MAC.Text = "02-AB-CD-EF-12-3F"
                           RunOnLoopback(form, form.Button_MAC)
                           Assert.Equal("Update OK, Starte Gerät neu ... OK", form.Text2.Text)
                           Assert.Equal(Color.LawnGreen, form.Text2.BackColor)
                           ' The hyphenated hex text becomes six bytes written from EEPROM address
                           ' 0, in the order typed.
                           Assert.Equal(New Byte() {&H2, &HAB, &HCD, &HEF, &H12, &H3F}, device.Eeprom.Take(6).ToArray())
                           Assert.Equal(&HFF, device.Eeprom(&H100))
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub StartUpdate_EndsRedWhenTheDeviceDoesNotAnswer()
        ' With the port bound by a socket that never replies, the run can only end through the
        ' program's own timeout.
        Using silent As New UdpClient(New IPEndPoint(IPAddress.Loopback, 5432))
            OnFormThread(Sub()
                             Using form As New AppForm()
                                 RunOnLoopback(form, form.Button_update)
                                 Assert.Equal("Timeout - Keine Antwort vom Gerät", form.Text2.Text)
                                 Assert.Equal(Color.Red, form.Text2.BackColor)
                                 Assert.True(form.Button_update.Enabled)
                                 ' A late reply does not carry the ended run on.
                                 Dim program As New IPEndPoint(IPAddress.Any, 0)
                                 silent.Receive(program)
                                 silent.Send({13}, 1, program)
                                 Pump(Function() False, 1)
                                 Assert.Equal("Timeout - Keine Antwort vom Gerät", form.Text2.Text)
                             End Using
                         End Sub)
        End Using
    End Sub
End Class
