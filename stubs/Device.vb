' Stand-in for the device: its network bootloader as AppForm.vb drives it over UDP, with the
' flash and the EEPROM kept in memory. It is not the device's firmware.
' Arguments: address (default 127.0.0.1) and port (default 5432).
Public Class Device
    Public Flash(61439) As Byte
    Public Eeprom(511) As Byte
    Private pointer As Integer

    Shared Sub Main(ByVal args() As String)
        Dim address As String = If(args.Length > 0, args(0), "127.0.0.1")
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 5432)
        Console.WriteLine("Device stand-in listening on " & address & " port " & port)
        Call New Device().Serve(New UdpClient(New IPEndPoint(IPAddress.Parse(address), port)))
    End Sub

    ''' <summary>
    ''' Answers each command from the same address and port that it came to, until the client is closed.
    ''' </summary>
    Public Sub Serve(ByVal udp As UdpClient)
        Dim peer As New IPEndPoint(IPAddress.Any, 0)
        Do
            Dim d() As Byte = udp.Receive(peer)
            Dim reply() As Byte = Answer(d)
            If reply IsNot Nothing Then udp.Send(reply, reply.Length, peer)
        Loop
    End Sub

    ''' <summary>
    ''' Carries out one command and gives its reply, or Nothing where the device sends none.
    ''' </summary>
    Private Function Answer(ByVal d() As Byte) As Byte()
        ' The two bytes after the command letter, high byte first: the address of "A", the length
        ' of "B" and "g".
        Dim highLow As Integer = If(d.Length >= 3, d(1) * 256 + d(2), 0)
        Select Case Chr(d(0))
            Case "R"
                Console.WriteLine("RST: restart")
                Return Nothing
            Case "P"
                Console.WriteLine("P: bootloader entered")
            Case "b"
                Console.WriteLine("b: block size 128")
                Return New Byte() {Asc("Y"), 0, 128}
            Case "e"
                Console.WriteLine("e: flash erased")
                For i As Integer = 0 To Flash.Length - 1
                    Flash(i) = &HFF
                Next
            Case "A"
                pointer = highLow
                Console.WriteLine("A: address " & pointer.ToString("X4"))
            Case "B"
                If Chr(d(3)) = "E" Then
                    Console.WriteLine("B: EEPROM " & pointer.ToString("X4") & ": " & BitConverter.ToString(d, 4, highLow))
                    Array.Copy(d, 4, Eeprom, pointer, highLow)
                Else
                    Array.Copy(d, 4, Flash, pointer, highLow)
                End If
                pointer += highLow
            Case "g"
                Dim data(highLow - 1) As Byte
                Array.Copy(If(Chr(d(3)) = "E", Eeprom, Flash), pointer, data, 0, highLow)
                pointer += highLow
                Return data
            Case "E"
                Dim sha As String = BitConverter.ToString(SHA256.Create().ComputeHash(Flash)).Replace("-", "").ToLower()
                Console.WriteLine("E: bootloader left, flash SHA-256 " & sha)
            Case Else
                Console.WriteLine("unknown command " & BitConverter.ToString(d))
                Return Nothing
        End Select
        Return New Byte() {13}
    End Function
End Class
