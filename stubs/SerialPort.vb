' Stand-in for the serial device (System.IO.Ports.SerialPort): Mono's SerialPort never raises
' DataReceived and can't open a pty. This one opens PortName as a file in the folder the program
' runs in (COM1 there is one end of a socat pty pair), raises DataReceived from a reader thread
' when bytes come in, and sets BaudRate on the line with `stty -F`. Only what Form1 uses.
' The file stays open from the first Open on; bytes that come while the port is closed are dropped.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Threading

Namespace Global.System.IO.Ports

    Public Class SerialDataReceivedEventArgs
        Inherits EventArgs
    End Class

    Public Class SerialPort
        Inherits Component

        Public Event DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)

        Public PortName As String = "COM1"
        Private _vitesse As Integer = 9600
        Private _ouvert As Boolean
        Private _flux As FileStream
        Private ReadOnly _recus As New Queue(Of Byte)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property BaudRate() As Integer
            Get
                Return _vitesse
            End Get
            Set(ByVal value As Integer)
                _vitesse = value
                If _ouvert Then AppliquerVitesse()
            End Set
        End Property

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return _ouvert
            End Get
        End Property

        Public ReadOnly Property BytesToRead() As Integer
            Get
                SyncLock _recus
                    Return _recus.Count
                End SyncLock
            End Get
        End Property

        Public Sub Open()
            If _ouvert Then Throw New InvalidOperationException("Le port " & PortName & " est déjà ouvert.")
            If _flux Is Nothing Then
                _flux = New FileStream(PortName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                Dim lecteur As New Thread(AddressOf Lire)
                lecteur.IsBackground = True
                lecteur.Start()
            End If
            _ouvert = True
            AppliquerVitesse()
        End Sub

        Public Sub Close()
            _ouvert = False
            SyncLock _recus
                _recus.Clear()
            End SyncLock
        End Sub

        Public Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            SyncLock _recus
                Dim n As Integer = Math.Min(count, _recus.Count)
                For i As Integer = 0 To n - 1
                    buffer(offset + i) = _recus.Dequeue()
                Next
                Return n
            End SyncLock
        End Function

        Public Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            If Not _ouvert Then Throw New InvalidOperationException("Le port " & PortName & " est fermé.")
            _flux.Write(buffer, offset, count)
            _flux.Flush()
        End Sub

        Private Sub AppliquerVitesse()
            Dim stty As Process = Process.Start(New ProcessStartInfo("stty", "-F " & PortName & " " & _vitesse) With {.UseShellExecute = False})
            stty.WaitForExit()
        End Sub

        Private Sub Lire()
            Dim tampon(511) As Byte
            Do
                Dim n As Integer = _flux.Read(tampon, 0, tampon.Length)
                If n = 0 Then Thread.Sleep(50)
                If n > 0 AndAlso _ouvert Then
                    SyncLock _recus
                        For i As Integer = 0 To n - 1
                            _recus.Enqueue(tampon(i))
                        Next
                    End SyncLock
                    RaiseEvent DataReceived(Me, New SerialDataReceivedEventArgs())
                End If
            Loop
        End Sub
    End Class
End Namespace
