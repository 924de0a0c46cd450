' Runs the built EmulAPI.exe as its users do: under Xvfb with openbox, in a scratch copy of the
' output folder, with a socat pty pair linked there as COM1 (the test plays the master on "master").
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Xunit

' Xvfb and openbox for all the tests, which run one at a time (port 502).
Public Class Ecran
    Implements IDisposable
    ''' <summary>
    ''' DISPLAY for every process that Lancer and Outil start; without its colon it names Xvfb's
    ''' socket file, /tmp/.X11-unix/X97, which is awaited at start.
    ''' </summary>
    Public Const Affichage As String = ":97"
    Private ReadOnly _xvfb As Process
    Private ReadOnly _openbox As Process

    Public Sub New()
        _xvfb = Automate.Lancer("Xvfb", Affichage & " -screen 0 1024x768x24", Path.GetTempPath())
        Automate.Attendre(Function() File.Exists("/tmp/.X11-unix/X" & Affichage.Substring(1)), "Xvfb")
        _openbox = Automate.Lancer("openbox", "", Path.GetTempPath())
        Thread.Sleep(1000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _openbox.Kill()
        _xvfb.Kill()
    End Sub
End Class

''' <summary>
''' Test classes marked with this collection share one Ecran, made before their first test and
''' disposed after the last, and xUnit runs them one after another.
''' </summary>
<CollectionDefinition("Automate")>
Public Class CollectionAutomate
    Implements ICollectionFixture(Of Ecran)
End Class

''' <summary>
''' Each instance owns a scratch folder, a socat pty pair, the program it starts and the master end;
''' Dispose stops the processes and deletes the folder.
''' </summary>
Public Class Automate
    Implements IDisposable
    Public Const Titre As String = "Emulation Modbus"
    Public ReadOnly Dossier As String = Path.Combine(Path.GetTempPath(), "emulapi-" & Guid.NewGuid().ToString("N"))
    Private _socat As Process
    Private _programme As Process
    Private _maitre As FileStream
    Private ReadOnly _recus As New List(Of Byte)

    ' valeurs: the text of ValeuresAPI.txt; avecBase: copy a made BD1.mdb in.
    Public Sub New(Optional ByVal valeurs As String = Nothing, Optional ByVal avecBase As Boolean = True)
        Directory.CreateDirectory(Dossier)
        Dim sortie As String = AppDomain.CurrentDomain.BaseDirectory
        For Each nom As String In {"EmulAPI.exe", "EmulAPI.exe.config", "ValeuresAPI.txt"}
            File.Copy(Path.Combine(sortie, nom), Chemin(nom))
        Next
        If valeurs IsNot Nothing Then File.WriteAllText(Chemin("ValeuresAPI.txt"), valeurs)
        ' BaseModele may build a whole Automate the first time, with avecBase False, so this line
        ' is not reached again inside it.
        If avecBase Then File.Copy(BaseModele(), Chemin("BD1.mdb"))
        ' socat runs in Dossier, so COM1 and master are linked there, in the program's working
        ' folder.
        _socat = Lancer("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=master", Dossier)
        Attendre(Function() File.Exists(Chemin("COM1")) AndAlso File.Exists(Chemin("master")), "le câble socat")
        ' A buffer size of 1 leaves the stream unbuffered, so written bytes reach the pty at once.
        _maitre = New FileStream(Chemin("master"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim lecteur As New Thread(AddressOf LireMaitre) With {.IsBackground = True}
        lecteur.Start()
    End Sub

    Public Function Chemin(ByVal nom As String) As String
        Return Path.Combine(Dossier, nom)
    End Function

    Public Shared Function Lancer(ByVal programme As String, ByVal arguments As String, ByVal dossier As String) As Process
        ' Outputs are redirected and drained asynchronously below, so a child that writes a lot
        ' never blocks on a full pipe.
        Dim info As New ProcessStartInfo(programme, arguments) With {.UseShellExecute = False, .WorkingDirectory = dossier, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("DISPLAY") = Ecran.Affichage
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p As Process = Process.Start(info)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>
    ''' Polls every 100 ms and throws TimeoutException naming quoi after secondes; an exception from
    ''' condition itself is not caught and ends the wait at once.
    ''' </summary>
    Public Shared Sub Attendre(ByVal condition As Func(Of Boolean), ByVal quoi As String, Optional ByVal secondes As Integer = 30)
        Dim fin As DateTime = DateTime.Now.AddSeconds(secondes)
        While Not condition()
            If DateTime.Now > fin Then Throw New TimeoutException("Attente trop longue : " & quoi)
            Thread.Sleep(100)
        End While
    End Sub

    Public Shared Function Outil(ByVal programme As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(programme, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("DISPLAY") = Ecran.Affichage
        Dim p As Process = Process.Start(info)
        Dim texte As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return texte
    End Function

    Public Shared Function Fenetre(ByVal titre As String) As String
        ' xdotool reads the name as a regular expression; the first matching window id comes back,
        ' or Nothing when none matches.
        Return Outil("xdotool", "search --name """ & titre & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
    End Function

    ' Answers the message box titled titre with the keys given.
    Public Shared Sub Repondre(ByVal titre As String, ByVal touches As String)
        Attendre(Function() Fenetre(titre) IsNot Nothing, "la boîte " & titre)
        Outil("xdotool", "windowactivate --sync " & Fenetre(titre) & " key " & touches)
    End Sub

    Public Sub Demarrer(Optional ByVal premiereFois As Boolean = False)
        _programme = Lancer("mono", "EmulAPI.exe", Dossier)
        ' Both callers that pass premiereFois start from a folder without BD1.mdb; the boxes
        ' Attention! then Fin! are answered in that order before the main window is awaited.
        If premiereFois Then
            Repondre("Attention!", "Return")
            Repondre("Fin!", "Return")
        End If
        Attendre(Function() Fenetre(Titre) IsNot Nothing, "la fenêtre principale")
        Thread.Sleep(500)
    End Sub

    ' Clicks at x, y in the main window's client area (menu: y = 16).
    Public Sub Cliquer(ByVal x As Integer, ByVal y As Integer)
        Dim fenetre As String = Automate.Fenetre(Titre)
        ' mousemove --window makes x and y relative to the window; click 1 is the left button.
        Outil("xdotool", "windowactivate --sync " & fenetre & " mousemove --window " & fenetre & " " & x & " " & y & " click 1")
        Thread.Sleep(700)
    End Sub

    ' Waits until debug.log holds texte (the program writes it after answering).
    Public Function Journal(ByVal texte As String) As String
        Dim contenu As String = Nothing
        Attendre(Function()
                     ' Read as UTF-16 on each poll for up to 5 seconds; a missing debug.log makes
                     ' ReadAllText throw through Attendre. The whole log at the moment of the
                     ' match is returned.
                     contenu = File.ReadAllText(Chemin("debug.log"), Text.Encoding.Unicode)
                     Return contenu.Contains(texte)
                 End Function, "« " & texte & " » dans debug.log", 5)
        Return contenu
    End Function

    Public Sub OuvrirCOM1()
        Cliquer(79, 16)
        ' The click at x 79 counts as done only once debug.log is gone from the folder.
        Attendre(Function() Not File.Exists(Chemin("debug.log")), "Ouverture COM1")
    End Sub

    ' Closes the main window and answers the question: Return for Yes, "Tab space" for No.
    Public Sub Fermer(ByVal touches As String)
        Outil("wmctrl", "-c """ & Titre & """")
        ' The anchored regex picks only the box titled exactly Question; the program then has 15
        ' seconds to exit.
        Repondre("^Question$", touches)
        If Not _programme.WaitForExit(15000) Then Throw New TimeoutException("le programme ne s'arrête pas")
    End Sub

    Private Sub LireMaitre()
        Dim tampon(511) As Byte
        ' The loop ends when a read gives 0 bytes or fails, as after Dispose closes _maitre; the
        ' exception is dropped so the thread just ends.
        Try
            Do
                Dim n As Integer = _maitre.Read(tampon, 0, tampon.Length)
                If n <= 0 Then Exit Do
                SyncLock _recus
                    _recus.AddRange(tampon.Take(n))
                End SyncLock
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ' Sends a frame (hex) on the master end and returns the bytes that come back within a second.
    Public Function Serie(ByVal trame As String) As Byte()
        SyncLock _recus
            ' Cleared first, so only bytes that follow this frame come back.
            _recus.Clear()
        End SyncLock
        Dim octets() As Byte = Hexa(trame)
        _maitre.Write(octets, 0, octets.Length)
        _maitre.Flush()
        ' No framing is done: whatever came within this fixed second is the answer, and an empty
        ' array is how tests check that nothing was answered.
        Thread.Sleep(1000)
        SyncLock _recus
            Return _recus.ToArray()
        End SyncLock
    End Function

    ' Sends one Modbus TCP request (hex) to 127.0.0.1:502 and returns the answer.
    Public Shared Function Tcp(ByVal requete As String) As Byte()
        Dim client As TcpClient = Nothing
        Attendre(Function()
                     Try
                         client = New TcpClient("127.0.0.1", 502)
                         Return True
                     Catch ex As SocketException
                         Return False
                     End Try
                 End Function, "le serveur TCP")
        Using client
            Dim flux As NetworkStream = client.GetStream()
            Dim octets() As Byte = Hexa(requete)
            flux.Write(octets, 0, octets.Length)
            Dim reponse As New List(Of Byte)
            Dim tampon(599) As Byte
            ' Reading stops when the server closes the connection; if it stays open, Read throws
            ' an IOException after 5 seconds.
            flux.ReadTimeout = 5000
            Do
                Dim n As Integer = flux.Read(tampon, 0, tampon.Length)
                If n <= 0 Then Exit Do
                reponse.AddRange(tampon.Take(n))
            Loop
            Return reponse.ToArray()
        End Using
    End Function

    Public Shared Function Hexa(ByVal texte As String) As Byte()
        texte = texte.Replace(" ", "")
        ' Spaces are dropped and each pair parsed in base 16: "01 03" gives {1, 3}; an odd last
        ' digit is ignored.
        Return Enumerable.Range(0, texte.Length \ 2).Select(Function(i) Convert.ToByte(texte.Substring(i * 2, 2), 16)).ToArray()
    End Function

    ' The frame with its Modbus CRC appended.
    Public Shared Function Trame(ByVal texte As String) As String
        ' "010300000001" gets 84 0A appended, giving "010300000001840A", since Crc puts the low
        ' byte first.
        Return texte & BitConverter.ToString(Crc(Hexa(texte))).Replace("-", "")
    End Function

    Public Shared Function Crc(ByVal octets As IEnumerable(Of Byte)) As Byte()
        ' Bitwise form of the CRC that the CRC16 module builds with a table: start FFFF, xor each
        ' byte into the low bits, then eight shifts, xoring A001 when the dropped bit is 1.
        Dim reste As Integer = &HFFFF
        For Each b As Byte In octets
            reste = reste Xor b
            For bit As Integer = 1 To 8
                reste = If((reste And 1) = 1, (reste >> 1) Xor &HA001, reste >> 1)
            Next
        Next
        Return {CByte(reste And &HFF), CByte(reste >> 8)}
    End Function

    ' Runs one statement on the folder's BD1.mdb and returns the first column of its first row.
    Public Function Base(ByVal sql As String, ByVal ParamArray valeurs() As Object) As Object
        Using connexion As New SqliteConnection("Data Source=" & Chemin("BD1.mdb"))
            connexion.Open()
            Dim cmd As SqliteCommand = connexion.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To valeurs.Length - 1
                ' Values bind by position to @p0, @p1 and so on; ExecuteScalar gives Nothing when
                ' no row comes back.
                cmd.Parameters.AddWithValue("@p" & i, valeurs(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Valeur(ByVal adresse As String) As Long
        ' An address with no row reads 0, as CLng(Nothing) is 0; a NULL value throws
        ' InvalidCastException.
        Return CLng(Base("SELECT valeurs FROM Table1 WHERE adresses = @p0", adresse))
    End Function

    ' A BD1.mdb made once by a first start, copied into each later folder.
    Private Shared _modele As String
    Private Shared Function BaseModele() As String
        If _modele Is Nothing Then
            Using premier As New Automate(avecBase:=False)
                premier.Demarrer(premiereFois:=True)
                ' Answers No at closing; the copy waits until Fermer has seen the program exit.
                premier.Fermer("Tab space")
                _modele = Path.Combine(Path.GetTempPath(), "emulapi-modele-" & Guid.NewGuid().ToString("N") & ".mdb")
                File.Copy(premier.Chemin("BD1.mdb"), _modele)
            End Using
        End If
        Return _modele
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The program is stopped and awaited before socat; the folder goes last, once both have
        ' exited.
        If _programme IsNot Nothing AndAlso Not _programme.HasExited Then _programme.Kill()
        If _programme IsNot Nothing Then _programme.WaitForExit()
        _socat.Kill()
        _socat.WaitForExit()
        _maitre.Dispose()
        Directory.Delete(Dossier, True)
    End Sub
End Class
