' Stand-in for the Siemens S7 PLC, a device that is not rebuilt: it listens on port 102 of the
' address it is given (127.0.0.1 by default), confirms each COTP connection request, acknowledges
' the S7 setup-communication job with the PDU size the job asked for, and holds the connection open.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Plc
    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Parse(If(args.Length > 0, args(0), "127.0.0.1")), 102)
        listener.Start()
        Console.WriteLine("PLC stand-in listening on " & listener.LocalEndpoint.ToString())
        While True
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client.GetStream())) With {.IsBackground = True}
            worker.Start()
        End While
    End Sub

    Private Sub Serve(stream As NetworkStream)
        Dim reader As New IO.BinaryReader(stream)
        Try
            While True
                Dim tpkt = reader.ReadBytes(4)
                If tpkt.Length < 4 Then Exit While
                Dim packet = reader.ReadBytes(tpkt(2) * 256 + tpkt(3) - 4)
                If packet(1) = &HE0 Then
                    ' Connection confirm: the request's source reference becomes the destination.
                    Send(stream, New Byte() {6, &HD0, packet(4), packet(5), 0, 1, 0})
                ElseIf packet(1) = &HF0 AndAlso packet(4) = 1 AndAlso packet(13) = &HF0 Then
                    ' Ack-data for setup communication, echoing the job's PDU reference and PDU size.
                    Send(stream, New Byte() {2, &HF0, &H80, &H32, 3, 0, 0, packet(7), packet(8), 0, 8, 0, 0, 0, 0,
                                             &HF0, 0, 0, 1, 0, 1, packet(19), packet(20)})
                End If
            End While
        Catch ex As Exception
        End Try
        stream.Close()
    End Sub

    Private Sub Send(stream As NetworkStream, cotp As Byte())
        Dim length = cotp.Length + 4
        stream.Write(New Byte() {3, 0, CByte(length \ 256), CByte(length Mod 256)}.Concat(cotp).ToArray(), 0, length)
    End Sub
End Module
