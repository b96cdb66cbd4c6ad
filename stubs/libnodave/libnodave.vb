' Stand-in for the libnodave library's .NET wrapper: only the members TalviNor calls, written from
' its callers. It speaks ISO-on-TCP (RFC 1006) to an S7 controller: TPKT, COTP connection
' request/confirm, then the S7 setup-communication job and its acknowledgement.
Imports System.Net.Sockets

Public Class libnodave
    Public Const daveProtoISOTCP As Integer = 122
    Public Const daveSpeed187k As Integer = 2

    Private Shared ReadOnly sockets As New List(Of Socket)

    Public Structure daveOSserialType
        Public rfd As Integer
        Public wfd As Integer
    End Structure

    ' Connects to the peer's port; returns a handle above 0, or 0 when it can't connect.
    Public Shared Function openSocket(port As Integer, peer As String) As Integer
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            s.Connect(peer, port)
        Catch ex As SocketException
            s.Close()
            Return 0
        End Try
        SyncLock sockets
            sockets.Add(s)
            Return sockets.Count
        End SyncLock
    End Function

    ' Closes the socket behind a handle from openSocket.
    Public Shared Function closeSocket(h As Integer) As Integer
        SyncLock sockets
            sockets(h - 1).Close()
        End SyncLock
        Return 0
    End Function

    Public Class daveInterface
        Friend Socket As Socket
        Private ReadOnly fds As daveOSserialType
        Private timeout As Integer = 1000

        Public Sub New(fds As daveOSserialType, name As String, localMPI As Integer, protocol As Integer, speed As Integer)
            Me.fds = fds
        End Sub

        ' How long a reply is awaited, in milliseconds.
        Public Sub setTimeout(tmo As Integer)
            timeout = tmo
        End Sub

        ' 0 when the handle names an open socket; ISO-on-TCP needs no other adapter set-up.
        Public Function initAdapter() As Integer
            SyncLock sockets
                If fds.rfd < 1 OrElse fds.rfd > sockets.Count Then Return -1
                Socket = sockets(fds.rfd - 1)
            End SyncLock
            Socket.ReceiveTimeout = timeout
            Return 0
        End Function
    End Class

    Public Class daveConnection
        Private ReadOnly di As daveInterface
        Private ReadOnly rack As Integer, slot As Integer

        Public Sub New(di As daveInterface, MPI As Integer, rack As Integer, slot As Integer)
            Me.di = di
            Me.rack = rack
            Me.slot = slot
        End Sub

        ' 0 when the controller confirms the connection and acknowledges setup communication.
        Public Function connectPLC() As Integer
            Try
                ' COTP connection request: calling TSAP 01 00, called TSAP 01 (rack, slot), TPDU size 1024.
                Dim cc = Exchange(New Byte() {&H11, &HE0, 0, 0, 0, 1, 0,
                                              &HC1, 2, 1, 0, &HC2, 2, 1, CByte(rack * 32 + slot), &HC0, 1, &HA})
                If cc(5) <> &HD0 Then Return -2
                ' COTP data with the S7 job: setup communication, 1 call each way, PDU size 480.
                Dim ack = Exchange(New Byte() {2, &HF0, &H80, &H32, 1, 0, 0, 0, 0, 0, 8, 0, 0,
                                               &HF0, 0, 0, 1, 0, 1, 1, &HE0})
                If ack(8) <> 3 OrElse ack(17) <> 0 OrElse ack(18) <> 0 OrElse ack(19) <> &HF0 Then Return -3
                Return 0
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ' Sends one COTP packet in a TPKT header and returns the whole TPKT reply.
        Private Function Exchange(cotp As Byte()) As Byte()
            Dim packet = New Byte() {3, 0, 0, CByte(cotp.Length + 4)}.Concat(cotp).ToArray()
            di.Socket.Send(packet)
            Dim reply = Receive(4)
            Return reply.Concat(Receive(reply(2) * 256 + reply(3) - 4)).ToArray()
        End Function

        Private Function Receive(count As Integer) As Byte()
            Dim buffer(count - 1) As Byte, got As Integer = 0
            While got < count
                Dim n = di.Socket.Receive(buffer, got, count - got, SocketFlags.None)
                If n = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                got += n
            End While
            Return buffer
        End Function
    End Class
End Class
