' Runs a blocking TCP echo server on port 502, the Modbus TCP port, on all interfaces, serving one
' client at a time and returning each received chunk in upper-case ASCII.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports ADODB
Imports ADOX
Imports ADODB.DataTypeEnum
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Module test

    Sub modbus2()

        Dim server As TcpListener = Nothing
        Try
            Dim port As Int32 = 502
            server = New TcpListener(IPAddress.Any, port)
            server.Start()
            ' Upper bound 1024 gives 1025 bytes, the most one Read returns.
            Dim bytes(1024) As Byte
            Dim data As String = Nothing
            ' This loop has no exit; only a SocketException leaves it, after which the listener
            ' stops and the console waits for Enter.
            While (True)
                Console.Write("Waiting for a connection... ")
                Dim client As TcpClient = server.AcceptTcpClient()
                Console.WriteLine("Connected!")
                data = Nothing
                Dim stream As NetworkStream = client.GetStream()
                Dim i As Int32
                i = stream.Read(bytes, 0, bytes.Length)
                ' Read returns 0 only when the client closes its side.
                While (i <> 0)
                    data = System.Text.Encoding.ASCII.GetString(bytes, 0, i)
                    Console.WriteLine(String.Format("Received: {0}", data))
                    data = data.ToUpper()
                    Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
                    stream.Write(msg, 0, msg.Length)
                    Console.WriteLine(String.Format("Sent: {0}", data))
                    i = stream.Read(bytes, 0, bytes.Length)
                End While
                client.Close()
            End While
        Catch e As SocketException
            Console.WriteLine("SocketException: {0}", e)
        Finally
            If server IsNot Nothing Then server.Stop()
        End Try
        Console.WriteLine(ControlChars.Cr + "Hit enter to continue...")
        Console.Read()
    End Sub

End Module
