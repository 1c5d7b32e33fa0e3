Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

'A UDP socket that receives on its own thread and raises an event for each datagram
Public Class clsSckUDP
    Public Event DataArrival(ByVal len As Integer, ByVal dat() As Byte, ByVal remoteEp As IPEndPoint, ByVal index As Integer)
    Public Event SocketError(ByVal err As Exception, ByVal idx As Integer)

    Public Index As Integer = 0 'Index of this socket in the array of worker sockets
    Private sck As Socket 'Nothing while the socket is not bound

    Public ReadOnly Property isBound() As Boolean
        Get
            Return sck IsNot Nothing
        End Get
    End Property

    Public Sub Bind(ByVal ip As String, ByVal port As Integer)
        sck = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        sck.Bind(New IPEndPoint(IPAddress.Parse(ip), port))
        Dim th As New Thread(AddressOf Receiving)
        th.IsBackground = True
        th.Start(sck)
    End Sub

    Public Sub SendTo(ByVal bytes() As Byte, ByVal remoteEp As IPEndPoint)
        sck.SendTo(bytes, remoteEp)
    End Sub

    Public Sub Close()
        Dim s As Socket = sck
        sck = Nothing 'Tell the receiving thread that it is closed on purpose
        If s IsNot Nothing Then s.Close()
    End Sub

    Private Sub Receiving(ByVal o As Object)
        Dim s As Socket = o
        Dim buf(65535) As Byte
        Try
            Do
                Dim ep As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                Dim len As Integer = s.ReceiveFrom(buf, ep)
                Dim dat(len - 1) As Byte
                Array.Copy(buf, dat, len)
                RaiseEvent DataArrival(len, dat, ep, Index)
            Loop While sck Is s
        Catch ex As Exception
            If sck Is s Then RaiseEvent SocketError(ex, Index)
        End Try
    End Sub
End Class
