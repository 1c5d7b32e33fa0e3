Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class TftpTests
    <Fact>
    Public Sub AClientReadsAFileOfTheFolderBlockByBlock()
        For Each length In {1300, 1024} 'a short last block, and an empty one
            Dim sent = MakeImage("tftp.bin", length)
            Assert.Equal(sent, Fetch("127.0.0.1", "tftp.bin"))
        Next
    End Sub

    <Fact>
    Public Sub AMissingEmptyOrOutsideFileGetsAnErrorPacketWithCode1()
        MakeImage("empty.bin", 0)
        Dim outside As String = Path.Combine(ImageDir, "..", "outside.bin")
        File.WriteAllText(outside, "outside")
        Try
            For Each name In {"missing.bin", "empty.bin", "..\outside.bin"}
                Dim ex = Assert.Throws(Of IOException)(Function() Fetch("127.0.0.1", name))
                Assert.StartsWith("Error 1: ", ex.Message)
            Next
        Finally
            File.Delete(outside)
        End Try
    End Sub

    'Reads a file by TFTP: a read request in octet mode, each block acknowledged, done at a block under 512 bytes
    Private Function Fetch(ByVal server As String, ByVal fileName As String) As Byte()
        Using udp As New UdpClient
            udp.Client.ReceiveTimeout = 3000
            Dim rrq() As Byte = Encoding.ASCII.GetBytes(ChrW(0) & ChrW(1) & fileName & ChrW(0) & "octet" & ChrW(0))
            udp.Send(rrq, rrq.Length, server, 69)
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
End Class
