' Sends a fixed-size firmware image, or a MAC address, to a device over UDP and checks the
' device's answers step by step. The image is 61440 bytes. It is preloaded from an embedded
' resource at start-up and can be replaced by a file of exactly that size. Both the update and the
' MAC button validate the input, set the starting step in state and call suche_Soldes, which
' resolves the host, connects the shared udpClient, resets the device and sends the bootloader
' command. BackgroundWorker1 receives replies off the UI thread, and each completed receive runs
' Datenempfang_verarbeiten on the UI thread, which restarts the receiver, advances state and sends
' the next command. Timer1 ends the run when no reply comes in time, and a rejected reply sends an
' end command and shows which phase failed.
Imports System.Threading
Imports System.Globalization
Imports System.Net.Sockets
Imports System.IO
Imports System.Net
Imports System.Text

Public Class AppForm
    'Address of device,Address can include an IP address or a name (via host file)

    Dim SoldesIP As System.Net.IPAddress              ' Adresse des Empfängers
    ''' <summary>
    ''' UDP port of the device. AppForm_Load sets it to 5432, and suche_Soldes reads it when it
    ''' connects.
    ''' </summary>
    Dim GLOINTPORT As Integer                   ' Zu verwendender Port 
    ''' <summary>
    ''' Command buffer reused for every send. Each step replaces it with a new array, so its length
    ''' is always the length of the datagram that goes out.
    ''' </summary>
    Dim bytCommand() As Byte = New Byte(-1) {}  ' Zu sendende Command-Bytearr.
    Dim daten() As Byte             ' Empfangene Daten
    ''' <summary>
    ''' Shared by the sending code and the receiving worker. After Connect in suche_Soldes, every
    ''' Send goes to the device's address and port, which is why no endpoint is passed to Send.
    ''' </summary>
    Dim udpClient As New UdpClient   ' Netzwerkverbindung
    Public receivingUdpClient As UdpClient
    ''' <summary>
    ''' Receive fills this with the sender of the last datagram. It starts as any address with port
    ''' 0.
    ''' </summary>
    Public RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, 0)
    Private SocketNO As Integer

    ''' <summary>
    ''' Keeps the worker's receive loop running. It is set before each worker start and cleared at
    ''' Ende.
    ''' </summary>
    Private RXEnabled As Boolean
    ''' <summary>
    ''' Counts timer ticks since the bootloader command or the last reply. Timer1_Tick compares it
    ''' with 30.
    ''' </summary>
    Private zeit As Integer
    ''' <summary>
    ''' Step of the running exchange, naming the reply expected next. 0 means no run is active and
    ''' replies are dropped, 1 to 966 are the firmware update steps, and 1000 to 1005 are the MAC
    ''' steps.
    ''' </summary>
    Private state As Long       ' program state
    Private Blocksize As Integer    ' Größe der zulertzt gemeldeten blöcke

    Dim updatefile As New OpenFileDialog
    Dim fssource As IO.FileStream
    ''' <summary>
    ''' Firmware image of 480 blocks of 128 bytes. VB array bounds are upper indices, so it holds
    ''' 61441 elements, and only the first 61440 are sent and compared.
    ''' </summary>
    Dim bytes(61440) As Byte ' Ablageplatz für die Daten
    Dim color_standard, color_red, color_green As Color

    Private Sub AppForm_HelpButtonClicked(ByVal sender As Object, _
       ByVal e As System.ComponentModel.CancelEventArgs) _
       Handles Me.HelpButtonClicked

        HelpForm.Show()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Text1.Enabled = False

        ' color_standard keeps Text2's designer colour, so a successful file load can restore it
        ' after an earlier error turned it red.
        color_red = Color.Red
        color_green = Color.LawnGreen
        color_standard = Text2.BackColor

        ' Preloads the image from the embedded resource, so an update can run without a file.
        ' Button_load_Click overwrites the same buffer.
        Array.Copy(My.Resources.SoldesLight16_Patch, _
           bytes, _
           61440)

        'Anpassung der Sprache
        If (Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName = "de") Then
            ' Button and group captions are replaced only for German UI cultures, and every other
            ' culture keeps the designer texts.
            Button_exit.Text = "Beenden"
            Button_update.Text = "Starte Update"
            Button_load.Text = "Datei laden"
            GroupBox1.Text = "Gewählte Datei"
            GroupBox2.Text = "Hostname oder IP"
        End If
    End Sub


    ''' <summary>
    ''' Hier wird die Anwendung entweder in den EXPERTEN- oder aber den Anwender-Modus geschaltet
    ''' </summary>
    Private Sub AppForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+F10 toggles the form between heights 200 and 250. Any height other than 250 is
        ' switched to 250 and gets the expert caption.
        If e.KeyCode = Keys.F10 And e.Control Then
            If Me.Height = 250 Then
                Me.Text = "Soldes Network Updater V1.0"
                Me.Height = 200
            Else
                Me.Text = "Achtung: Expertenmodus"
                Me.Height = 250
            End If
        End If
    End Sub


    Private Sub Button_load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_load.Click
        ' Datei öffnen und überprüfen auf Kompatibilität
        ' Wir benötigen eine Update-Datei


        updatefile.AddExtension = True
        updatefile.Filter = "Update-Dateien (*.sne)|*.sne|Alle Dateien (*.*)|*.*"

        If (updatefile.ShowDialog = Windows.Forms.DialogResult.OK) Then

            Dim dateiname As String

            dateiname = System.IO.Path.GetFileName(updatefile.FileName)
            ' Open the file to read
            fssource = New IO.FileStream(updatefile.FileName, _
                    FileMode.Open, _
                    FileAccess.Read)

            If fssource Is Nothing Then
                Text2.BackColor = color_red
                Text2.Text = "File could not be opened"
                Text2.BackColor = color_red
                Text2.Refresh()
                Button_update.Enabled = False
                Text1.Text = ""
                Text1.Refresh()
                Exit Sub

            ElseIf fssource.Length <> 61440 Then
                Text2.BackColor = color_red
                Text2.Text = ("update file invalid !")
                Text2.Refresh()
                Button_update.Enabled = False
                Text1.Text = ""
                Text1.Refresh()
                fssource.Close()
                Exit Sub
            End If

            ' Only a file of exactly 61440 bytes gets here, so a single read fills the whole image
            ' of 480 blocks. A rejected file leaves the previous image in bytes but disables the
            ' update button.
            fssource.Read(bytes, 0, 61440)
            fssource.Close()
            Text1.Text = dateiname
            Text1.Refresh()
            Text2.BackColor = color_standard
            Text2.Text = "File load OK"
            Text2.Refresh()
            Button_update.Enabled = True

        Else
            ' Cancelling the dialog also disables updating, even when an image is already loaded.
            MessageBox.Show("You must select a valid file to proceed!", "File error", _
           MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Text1.Text = ""
            Text1.Refresh()
            Text2.Text = "Error while loading file"
            Text2.BackColor = color_red
            Text2.Refresh()
            Button_update.Enabled = False
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' End stops the whole application at once, right after the socket is closed.
    ''' </summary>
    Private Sub Button_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_exit.Click
        ' Run exit code.
        udpClient.Close()
        End
    End Sub


    ''' <summary>
    ''' Checks that the host and MAC fields are not empty. An empty field gives a warning and False,
    ''' and nothing else changes; otherwise the progress and status are reset and True is returned.
    ''' </summary>
    Private Function Pruefe_Daten() As Boolean

        If TextBox_hostname.Text = "" Then
            MsgBox("Bitte IP-Adresse oder Hostname ins Feld eingeben !", MsgBoxStyle.OkOnly, "Benutzereingabe erforderlich")
            Return False
        End If

        If TextBox_MAC.Text = "" Then
            MsgBox("Bitte MAC-Adresse in Form 00-50-C2-9D-B1-23 ins Feld eingeben !", MsgBoxStyle.OkOnly, "Benutzereingabe erforderlich")
            Return False
        End If

        Button_exit.Enabled = False
        ProgressBar1.Value = 1      'Fortschritts-Symbol aktualisieren
        ProgressBar1.Maximum = 10
        Text2.BackColor = color_standard
        Return True
    End Function

    ''' <summary>
    ''' Shared start of both runs. Callers set state and the bar maximum first, because the replies
    ''' this triggers are handled by that state. It then disables exit, starts the timeout, resolves
    ''' and connects, resets the device and sends the bootloader command.
    ''' </summary>
    Private Sub suche_Soldes()
        Try

            Button_exit.Enabled = False

            Timer1.Start()
            ProgressBar1.Value += 1      'Fortschritts-Symbol aktualisieren

            '###########################################################################
            ' 1. Anzugebene Adresse versuchen als IP-Adresse zu konvertieren
            '    Tritt kein Fehler auf kann nach 3 gegangen werden
            '    sonst Adresse als Name betrachten und versuchen über den Name-Server 
            '    zu Adreese zu gelangen.
            '###########################################################################
            IPAddress.TryParse(TextBox_hostname.Text, SoldesIP)

            ' TryParse sets SoldesIP to Nothing when the text is not an address, so only then is
            ' the name resolved. The first address in the resolver's list is used.
            If SoldesIP Is Nothing Then
                'Umweg über NAME-Server
                SoldesIP = Dns.GetHostEntry(TextBox_hostname.Text).AddressList(0)
            End If

            udpClient.Connect(SoldesIP, GLOINTPORT)

            '###########################################################################
            ' Durchführung eines Gerätereset
            '###########################################################################

            Text2.Text = "Reset des Gerätes"
            Text2.Refresh()
            ' The reset command goes out three times, 30 and 40 ms apart, so the device is reset
            ' if any one of the datagrams arrives. These sleeps and the 2.1 s wait after them
            ' block the UI thread.
            bytCommand = Encoding.ASCII.GetBytes("RST" & vbCr & vbLf)
            udpClient.Send(bytCommand, bytCommand.Length)
            Thread.Sleep(30)
            udpClient.Send(bytCommand, bytCommand.Length)
            Thread.Sleep(40)
            udpClient.Send(bytCommand, bytCommand.Length)

            ProgressBar1.Value += 1
            Thread.Sleep(2100)
            ProgressBar1.Value += 1


            '###########################################################################
            ' Eintreten in den Bootloadre-Modus
            '###########################################################################

            zeit = 0        ' Time-Out-Zeiter starten...
            ' Timer1 was started above and zeit restarts here, so the 30-tick timeout counts from
            ' the bootloader command. The reply to it is handled as state 1 or 1000, whichever the
            ' calling button set.
            Text2.Text = "Trying to enter bootloader"
            Text2.Refresh()
            bytCommand = Encoding.ASCII.GetBytes("P" & vbCr & vbLf)
            udpClient.Send(bytCommand, bytCommand.Length)
            ProgressBar1.Value += 1

            RXEnabled = True
            ' A worker still waiting from an earlier run receives this run's replies.
            If Not BackgroundWorker1.IsBusy Then BackgroundWorker1.RunWorkerAsync()

        Catch ex As Exception
            ' The timeout is stopped and the run ended first, so the status stays red and a late
            ' reply is ignored. A host that does not resolve gets its own message, every other
            ' failure the exception's text.
            Timer1.Stop()
            state = 0
            If TypeOf ex Is SocketException AndAlso CType(ex, SocketException).SocketErrorCode = SocketError.HostNotFound Then
                MsgBox("Connect to device failed, check hostname", MsgBoxStyle.Critical)
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
            Text2.BackColor = color_red
            Button_update.Enabled = True
            Button_exit.Enabled = True
        End Try

    End Sub

    Private Sub Button_update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_update.Click
        If Not Pruefe_Daten() Then Exit Sub
        ' This is set after Pruefe_Daten set the maximum to 10, so the bar spans the long update
        ' run. Datenempfang_verarbeiten stops adding once the bar reaches the maximum.
        ProgressBar1.Maximum = 967
        Button_update.Enabled = False
        state = 1
        suche_Soldes()
    End Sub

    Private Sub Button_MAC_Click(sender As System.Object, e As System.EventArgs) Handles Button_MAC.Click
        If Not Pruefe_Daten() Then Exit Sub
        ProgressBar1.Maximum = 10
        ' State 1000 sends the reply to the bootloader command to the MAC branch instead of the
        ' block-size request of the update.
        state = 1000
        suche_Soldes()
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        zeit += 1
        ' The designer sets no Interval, so the default of 100 ms applies. 30 ticks without a
        ' reply is therefore about 3 s. zeit is reset on every reply. State 0 ends the run, so a
        ' late reply is ignored.
        If zeit = 30 Then
            Timer1.Stop()
            state = 0
            ProgressBar1.Value = 0
            Button_exit.Enabled = True
            Button_update.Enabled = True
            Text2.BackColor = color_red
            Text2.Text = "Timeout - Keine Antwort vom Gerät"
            Text2.Refresh()
        End If
    End Sub

    Private Sub AppForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The port must be set before suche_Soldes connects.
        GLOINTPORT = 5432        ' Welcher Port zu verwenden ist wird zentral bestimmt.
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and only hands the datagram on as its result. It returns on the first
    ''' non-empty one, so RunWorkerCompleted handles exactly one reply on the UI thread. A failed
    ''' receive is shown and marked as cancelled, so no reply is handled for it.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            While RXEnabled
                ' Receive blocks until a datagram arrives, so RXEnabled is only checked between
                ' datagrams. An empty datagram is skipped.
                e.Result = udpClient.Receive(RemoteIpEndPoint)
                If e.Result.Length <> 0 Then
                    Exit Sub
                End If
            End While
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once per received datagram and moves the exchange one step: it checks
    ''' the reply expected for state, sends the next command and advances state. A rejected reply
    ''' jumps to korrektur and the last step jumps to Ende. Every other path leaves by Exit Sub and
    ''' keeps the run going.
    ''' </summary>
    Private Sub Datenempfang_verarbeiten(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted


        Try
            Dim mac_byte1, mac_byte2, mac_byte3, mac_byte4, mac_byte5, mac_byte6 As Integer
            Dim telegram As String

            '---------------------------
            ' Empfang des gesendeten Datagrammes durch Event-Auslösung
            ' hier Verarbeitung des bzw. der empfangenen Datagramme
            '    Auswuertung:  1. Wenn String mit Bootloader beginnt weiter,
            '      sonst ....    
            '
            '    Bootloader: 1. Blocklaenge  testen, im String auf 'Y' verweis
            '                   Byte 2 gibt in Anzahl gesendeter Bloecke an
            '

            If state = 0 Or e.Cancelled Then
                ' After Ende sets state to 0, a late reply ends here without restarting the
                ' receiver, which stops the receive loop. So does a failed receive.
                Exit Sub
            End If
            ' Only this handler sets daten, on the UI thread, so the next receive cannot change it
            ' while it is handled.
            daten = e.Result

            ' Einschalten des receives, da ausgeschaltet bei Empfang eines Datagrammes
            RXEnabled = True
            ' The worker is restarted before the reply is handled, so it is already waiting when
            ' the device answers the command sent below. Resetting zeit holds off the timeout.
            BackgroundWorker1.RunWorkerAsync()
            zeit = 0


            'Fortschritts-Symbol aktualisieren
            If ProgressBar1.Value < ProgressBar1.Maximum Then
                ProgressBar1.Value += 1
            End If


            ' The worker only returns non-empty datagrams, so daten(0) always exists. Most steps
            ' accept a reply whose first byte is a carriage return and reject anything else.
            Select Case state
                Case 1
                    'Block-Command
                    If Chr(daten(0)) = vbCr Then
                        ' Text2 still holds the bootloader message from suche_Soldes, so "...OK"
                        ' is appended to it.
                        state = state + 1
                        bytCommand = Encoding.ASCII.GetBytes("b" + vbCr + vbLf)
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Text2.Text += "...OK"
                        Text2.Refresh()
                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 2
                    '###########################################################################
                    ' Blockgröße
                    '###########################################################################
                    '
                    If daten.Length >= 3 Then
                        If Chr(daten(0)) = "Y" Then
                            Blocksize = daten(2)
                            If Blocksize <> 128 Then
                                MsgBox("Wrong blocksize, only 128bytes are supported", MsgBoxStyle.OkOnly, "Error")
                            Else
                                Text2.Text = "Blockgröße OK, lösche Flash"
                                Text2.Refresh()
                                state = state + 1
                                bytCommand = Encoding.ASCII.GetBytes("e" + vbCr + vbLf)
                                udpClient.Send(bytCommand, bytCommand.Length)
                                Exit Sub
                            End If
                        Else
                            GoTo korrektur
                        End If
                    Else
                        Exit Sub
                    End If

                Case 3
                    '###########################################################################
                    'Chip löschen
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        state = state + 1
                        ' The same three-byte command is sent again in state 484, after the last
                        ' block and before verification starts.
                        bytCommand = Encoding.ASCII.GetBytes("A" + vbNullChar + vbNullChar)
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Text2.Text = "Chip gelöscht, starte download des neuen Programms "
                        Text2.Refresh()
                        Exit Sub

                    Else
                        GoTo korrektur
                    End If

                Case 4 To 483
                    '###########################################################################
                    'Daten schreiben
                    '###########################################################################
                    '

                    If Chr(daten(0)) = vbCr Then
                        Text2.Text = "Schreibe Daten ... "

                        ' ASCII encoding turns Chr(128) into '?', so byte 2 is set to 128
                        ' afterwards. The 4-byte header is then grown to 133 bytes: the block
                        ' fills offsets 4 to 131 and the last byte stays zero.
                        bytCommand = Encoding.ASCII.GetBytes("B" + vbNullChar + Chr(128) + "F")
                        bytCommand(2) = 128
                        Array.Resize(bytCommand, bytCommand.Length + 128 + 1)


                        ' The block index is state - 4. State 4 sends bytes 0 to 127, and state
                        ' 483 sends block 479, bytes 61312 to 61439, which is the end of the
                        ' image.
                        Array.Copy(bytes, _
                                   (state - 4) * 128, _
                                   bytCommand, _
                                   4, _
                                   128)

                        udpClient.Send(bytCommand, bytCommand.Length)

                        state = state + 1
                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 484
                    '###########################################################################
                    'Reset Schreibzeiger
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        state = state + 1
                        bytCommand = Encoding.ASCII.GetBytes("A" + vbNullChar + vbNullChar)
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 485
                    '###########################################################################
                    'Verify Daten
                    '###########################################################################
                    '

                    If Chr(daten(0)) = vbCr Then
                        state = state + 1
                        ' Uses the same header fix as the write command. The reply to this first
                        ' request is what state 486 compares with block 0.
                        bytCommand = Encoding.ASCII.GetBytes("g" + vbNullChar + Chr(128) + "F")
                        bytCommand(2) = 128
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Text2.Text = "Verifiziere Daten ...."
                        Text2.Refresh()
                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 486 To 965

                    ' A reply that is not 128 bytes long is ignored. State stays the same, and the
                    ' receiver is already restarted with zeit reset, so the step waits for the
                    ' next datagram.
                    If daten.Length = 128 Then
                        Dim i As Integer
                        Dim telegrammtrue As Boolean

                        telegrammtrue = True
                        For i = 0 To daten.Length - 1
                            ' The block index is state - 486, so state 486 checks block 0 and
                            ' state 965 checks block 479 at offset 61312. Every byte is compared,
                            ' and any mismatch sends the run to korrektur.
                            If daten(i) <> bytes((state - 486) * 128 + i) Then
                                telegrammtrue = False
                            End If
                        Next
                        If telegrammtrue = False Then
                            GoTo korrektur
                        End If

                        ' After the last block, the end command is sent instead of another read
                        ' request. State then becomes 966, and its reply finishes the update.
                        If state = 965 Then
                            bytCommand = System.Text.Encoding.ASCII.GetBytes("E" & vbCrLf & "-.-THR2010")
                            udpClient.Send(bytCommand, bytCommand.Length)
                            Text2.Text = "Datenvergleich .... OK"
                            Text2.Refresh()
                        Else
                            bytCommand = Encoding.ASCII.GetBytes("g" + vbNullChar + Chr(128) + "F")
                            bytCommand(2) = 128
                            udpClient.Send(bytCommand, bytCommand.Length)
                        End If
                        state = state + 1
                    End If
                    Exit Sub

                Case 966
                    '###########################################################################
                    'Teste Datenblock Nr.
                    '################# dieser state muss nacheinander erreicht werden!

                    If Chr(daten(0)) = vbCr Then
                        ' Success goes straight to Ende and skips the error steps in korrektur.
                        state = state + 1
                        Text2.Text = "Gerät wurde neu gestartet, Update erfolgreich"
                        Text2.Refresh()
                        Text2.BackColor = color_green
                        GoTo Ende
                    Else
                        GoTo korrektur
                    End If

                    '########################################################################
                    '#########  Schreiben der Applikations MAC Adresse
                Case 1000
                    ' MAC schreiben
                    If Chr(daten(0)) = vbCr Then
                        ' Same three-byte command as in states 3 and 484, here sent as soon as the
                        ' bootloader answers.
                        bytCommand = Encoding.ASCII.GetBytes("A" + vbNullChar + vbNullChar)
                        udpClient.Send(bytCommand, bytCommand.Length)
                        state = state + 1
                        Text2.Text = "....OK"
                        Text2.Refresh()
                        Exit Sub

                    Else
                        GoTo korrektur
                    End If

                Case 1001
                    '###########################################################################
                    ' Schreiben der MAC-Adresse
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        Text2.Text = "Schreibe MAC-Adresse"

                        ' Two hex digits per byte are read at positions 1, 4, 7, 10, 13 and 16,
                        ' matching the prompt's form. For 00-50-C2-9D-B1-23 the third pair C2
                        ' gives 194. Text that is too short or not hex throws, and the outer Catch
                        ' reports it.
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 1, 2)
                        mac_byte1 = CLng("&H" + telegram)
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 4, 2)
                        mac_byte2 = CLng("&H" + telegram)
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 7, 2)
                        mac_byte3 = Byte.Parse(telegram, NumberStyles.HexNumber)
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 10, 2)
                        mac_byte4 = CLng("&H" + telegram)
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 13, 2)
                        mac_byte5 = CLng("&H" + telegram)
                        telegram = Microsoft.VisualBasic.Mid(TextBox_MAC.Text, 16, 2)
                        mac_byte6 = CLng("&H" + telegram)


                        ' ReDim (10) gives 11 bytes: a four-byte header with length 6 in byte 2,
                        ' the six MAC bytes at offsets 4 to 9, and a zero last byte.
                        ReDim bytCommand(10)
                        bytCommand(0) = &H42
                        bytCommand(1) = 0
                        bytCommand(2) = 6
                        bytCommand(3) = &H45
                        bytCommand(4) = mac_byte1
                        bytCommand(5) = mac_byte2
                        bytCommand(6) = mac_byte3
                        bytCommand(7) = mac_byte4
                        bytCommand(8) = mac_byte5
                        bytCommand(9) = mac_byte6


                        udpClient.Send(bytCommand, bytCommand.Length)
                        state = state + 1
                        Text2.Text = "....OK"
                        Text2.Refresh()
                        Exit Sub

                    Else
                        GoTo korrektur
                    End If

                Case 1002

                    '###########################################################################
                    'Schreibe Checksumme
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        Text2.Text = "Schreibe checksumme"
                        state += 1
                        ' Unlike the other three-byte commands, the second byte here is 1 instead
                        ' of zero.
                        bytCommand = Encoding.ASCII.GetBytes(("A" + Chr(1) + vbNullChar))
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Exit Sub

                    Else
                        GoTo korrektur
                    End If

                Case 1003
                    '###########################################################################
                    'Write element checksum
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        state += 1
                        ' ReDim (5) gives 6 bytes: the same header shape with length 1, the single
                        ' value FF at offset 4, and a zero last byte.
                        ReDim bytCommand(5)
                        bytCommand(0) = &H42
                        bytCommand(1) = 0
                        bytCommand(2) = 1
                        bytCommand(3) = &H45
                        bytCommand(4) = &HFF
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Text2.Text = "...OK"
                        Text2.Refresh()

                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 1004
                    '###########################################################################
                    'Check Update 
                    '###########################################################################
                    '
                    If Chr(daten(0)) = vbCr Then
                        ' State 1005 expects the reply to this end command.
                        bytCommand = System.Text.Encoding.ASCII.GetBytes("E" & vbCrLf & "-.-WELVOVO-2010")
                        udpClient.Send(bytCommand, bytCommand.Length)
                        Text2.Text = "Update OK, Starte Gerät neu"
                        Text2.Refresh()
                        state += 1
                        Exit Sub
                    Else
                        GoTo korrektur
                    End If

                Case 1005
                    ' Device restart
                    If Chr(daten(0)) = vbCr Then
                        Text2.Text = (Text2.Text + " ... OK")
                        Text2.Refresh()
                        Text2.BackColor = color_green
                        GoTo Ende
                    End If

            End Select


' Reached by GoTo from a rejected reply, or by falling out of the Select when a case neither exits
' nor jumps, as in states 2 and 1005. It sends E with CR LF to the device and picks the message by
' state. For example, a mismatch at state 500 is not below 485 but is below 1000, so the
' verification message is shown.
korrektur:

            Text2.BackColor = color_red
            bytCommand = Encoding.ASCII.GetBytes("E" + vbCrLf)
            udpClient.Send(bytCommand, bytCommand.Length)
            If state < 485 Then
                Text2.Text = "Flash programmieren fehlgeschlagen"
            Else
                If state < 1000 Then
                    Text2.Text = "Verifizieren der Daten fehlgeschlagen"
                Else
                    Text2.Text = "MAC schreiben fehlgeschlagen"
                End If

            End If
            Text2.Refresh()

Ende:

            ' Shared end of both success and failure. The worker restarted at the top of this
            ' handler stays in its Receive, and whatever it gets next is dropped by the state
            ' check at the top.
            RXEnabled = False

            Timer1.Stop()
            state = 0
            Button_exit.Enabled = True
            Button_update.Enabled = True

        Catch ex As Exception
            ' An exception in any step, such as an unparsable MAC byte, only shows its message.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub


End Class ' end of class AppForm
