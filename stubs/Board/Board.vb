Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

'Stand-in for the WIZ610wi board (a device), used here only: its RedBoot console on the board's end of the
'pty pair. It echoes what is typed and answers Ctrl-C, ip_address, load (fetching the file from the TFTP
'server for real) and fis create; each flashed image is kept as a file in the flash folder.
'Usage: mono Board.exe BOARD_END FLASH_FOLDER
Public Module Board
    Private input As FileStream
    Private output As FileStream
    Private flashDir As String
    Private server As String = "" 'The TFTP server that ip_address -h names
    Private loaded() As Byte = {} 'What the last load put in memory

    Public Sub Main(ByVal args() As String)
        input = New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        output = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        flashDir = args(1)
        Directory.CreateDirectory(flashDir)
        Say("RedBoot(tm) bootstrap and debug environment [ROMRAM]" & vbCrLf)
        Do
            Dim line As String = ReadLine()
            If line Is Nothing Then Exit Do
            Execute(line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            Say("RedBoot> ")
        Loop
    End Sub

    Private Sub Say(ByVal text As String)
        Dim b() As Byte = Encoding.ASCII.GetBytes(text)
        output.Write(b, 0, b.Length)
        output.Flush()
    End Sub

    'Reads a line that ends in CR, echoing it; Ctrl-C drops what was typed and gives the prompt
    Private Function ReadLine() As String
        Dim line As New StringBuilder
        Do
            Dim c As Integer = input.ReadByte()
            Select Case c
                Case -1
                    Return Nothing
                Case 3
                    line.Clear()
                    Say("^C" & vbCrLf & "RedBoot> ")
                Case 13
                    Say(vbCrLf)
                    Return line.ToString()
                Case 10
                Case Else
                    line.Append(ChrW(c))
                    Say(ChrW(c))
            End Select
        Loop
    End Function

    'The value that follows the option in the command, or Nothing
    Private Function Opt(ByVal cmd() As String, ByVal name As String) As String
        Dim i As Integer = Array.IndexOf(cmd, name)
        Return If(i >= 0 AndAlso i + 1 < cmd.Length, cmd(i + 1), Nothing)
    End Function

    Private Function FromHex(ByVal value As String) As Long
        Return Convert.ToInt64(value.Replace("0x", ""), 16)
    End Function

    Private Sub Execute(ByVal cmd() As String)
        If cmd.Length = 0 Then Exit Sub
        Select Case cmd(0)
            Case "ip_address"
                server = Opt(cmd, "-h")
                Say("IP: " & Opt(cmd, "-l") & "/255.255.255.0, Gateway: 0.0.0.0" & vbCrLf & "Default server: " & server & vbCrLf)
            Case "load"
                Dim base As Long = FromHex(Opt(cmd, "-b"))
                Try
                    loaded = Fetch(server, cmd(cmd.Length - 1))
                    Say(String.Format("Raw file loaded 0x{0:x8}-0x{1:x8}, assumed entry at 0x{0:x8}", base, base + loaded.Length - 1) & vbCrLf)
                Catch ex As Exception
                    Say("Can't load '" & cmd(cmd.Length - 1) & "': " & ex.Message & vbCrLf)
                End Try
            Case "fis"
                Dim name As String = cmd(cmd.Length - 1)
                Thread.Sleep(300) 'Reading the flash directory
                Say("An image named '" & name & "' exists - continue (y/n)? ")
                If ReadLine() <> "y" Then Exit Sub
                Dim at As Long = FromHex(If(Opt(cmd, "-f"), Opt(cmd, "-e")))
                Dim blocks As Integer = (loaded.Length + &HFFFF) \ &H10000
                Flash(String.Format("... Erase from 0x{0:x8}-0x{1:x8}: ", at, at + blocks * &H10000), blocks)
                Flash(String.Format("... Program from 0x80100000-0x{0:x8} at 0x{1:x8}: ", &H80100000L + blocks * &H10000, at), blocks)
                File.WriteAllBytes(Path.Combine(flashDir, name), loaded)
                Flash("... Erase from 0xbffe0000-0xc0000000: ", 1)
                Flash("... Program from 0x80ff0000-0x81000000 at 0xbffe0000: ", 1)
        End Select
    End Sub

    'A flash step: its dots one at a time, a block each
    Private Sub Flash(ByVal text As String, ByVal blocks As Integer)
        Say(text)
        For i As Integer = 1 To blocks
            Thread.Sleep(20)
            Say(".")
        Next
        Say(vbCrLf)
    End Sub

    'Reads a file by TFTP: a read request in octet mode, each block acknowledged, done at a block under 512 bytes
    Public Function Fetch(ByVal host As String, ByVal fileName As String) As Byte()
        Using udp As New UdpClient
            udp.Client.ReceiveTimeout = 3000
            Dim rrq() As Byte = Encoding.ASCII.GetBytes(ChrW(0) & ChrW(1) & fileName & ChrW(0) & "octet" & ChrW(0))
            udp.Send(rrq, rrq.Length, host, 69)
            Dim data As New MemoryStream
            Dim blk As Integer = 1
            Do
                Dim ep As IPEndPoint = Nothing
                Dim pkt() As Byte
                Try
                    pkt = udp.Receive(ep)
                Catch ex As SocketException
                    Throw New TimeoutException("timed out")
                End Try
                If pkt(1) = 5 Then Throw New IOException("Error " & (pkt(2) * 256 + pkt(3)) & ": " & Encoding.ASCII.GetString(pkt, 4, pkt.Length - 5))
                If pkt(1) = 3 AndAlso pkt(2) * 256 + pkt(3) = blk Mod 65536 Then
                    data.Write(pkt, 4, pkt.Length - 4)
                    udp.Send(New Byte() {0, 4, pkt(2), pkt(3)}, 4, ep)
                    If pkt.Length - 4 < 512 Then Return data.ToArray()
                    blk += 1
                End If
            Loop
        End Using
    End Function
End Module
