' Acts as a serial slave using the Modbus RTU frame layout, answering function 3 reads and
' applying function 6 and 16 writes. Register values come from LesDonnees, a name/value list
' loaded from ValeuresAPI.txt when the form is built; requests can grow it, and it is saved back
' on close. Load trims that list, creates the BD1.mdb table and the log file, then starts
' serveur_tcp_ip.modbus on a background worker. The serial handler collects its trace in debugtxt,
' which Timer1 copies to the screen, and the port is opened only from the menu.
Imports System.IO
Imports System.IO.Ports
Imports System.Text
Public Class Form1
    ''' <summary>
    ''' Number of frames handled by the serial handler. Txtactivity_TextChanged shows it, and each
    ''' frame also copies it into %MW10.
    ''' </summary>
    Dim motdecom As Integer
    ''' <summary>
    ''' Set while DataReceived handles a frame, so a call that arrives in the meantime skips parsing
    ''' and replying.
    ''' </summary>
    Dim interlock As Boolean
    Dim valeurAPITxt As String = My.Application.Info.DirectoryPath & "\ValeuresAPI.txt"
    ''' <summary>
    ''' Holds names and values in turn. CRLF is removed before splitting on ";", so "a;1;\r\nb;2;"
    ''' gives a, 1, b, 2 and a trailing empty string, which Load removes. The file must exist when
    ''' the form is built.
    ''' </summary>
    Dim LesDonnees() As String = Split(My.Computer.FileSystem.ReadAllText(valeurAPITxt, Encoding.Default).Replace(vbCrLf, ""), ";")
    Dim VitCom As Double = 19200
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Answering Yes renames the current file to ValeuresAPI.Back.txt, replacing any older
        ' backup, and then rewrites ValeuresAPI.txt from the list.
        Dim result As MsgBoxResult = MessageBox.Show("Voulez vous sauvegarder les modifications de nouvelles variable et valeur dans votre base donnée?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If (result = MsgBoxResult.Yes) Then
            Dim backupTxt As String = My.Application.Info.DirectoryPath & "\ValeuresAPI.Back.txt"
            If My.Computer.FileSystem.FileExists(backupTxt) Then My.Computer.FileSystem.DeleteFile(backupTxt, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            If My.Computer.FileSystem.FileExists(valeurAPITxt) Then My.Computer.FileSystem.RenameFile(valeurAPITxt, "ValeuresAPI.Back.txt")
            Dim ligne As String = Nothing
            ' Writes one "name;value;" line per pair. With an odd count, such as 5 elements, only
            ' indices 0 to 3 are written.
            For i As Integer = 0 To LesDonnees.Length - 2 Step 2
                ligne &= LesDonnees(i) & ";" & LesDonnees(i + 1) & ";" & vbCrLf
            Next i
            My.Computer.FileSystem.WriteAllText(valeurAPITxt, ligne, False, Encoding.Default)
        End If
    End Sub
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Call CRC16.crc16def()
            Dim fileExists As Boolean = File.Exists("BD1.mdb")
            ' Drops the empty element that the file's final ";" leaves after the split.
            If LesDonnees(LesDonnees.Length - 1) = vbNullString Then ReDim Preserve LesDonnees(LesDonnees.Length - 2)
            If fileExists = False Then
                MessageBox.Show("Votre base de donnée de variable n'a pas était trouvée, je vais donc la crée et cela peut prendre un certain temps, soyer patient.", "Attention!", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                Cursor = Cursors.AppStarting
                TData.CreateBaseAccess("BD1.mdb")
                Dim i As Integer = 0
                Dim requete As String = vbNullString
                ' A new database gets 1000 rows %MW0 to %MW999, each holding its own index, and
                ' 201 rows %M0 to %M200 holding 0.
                requete = "CREATE TABLE Table1 (adresses CHAR, valeurs SMALLINT);"
                TData.RequeteNonQuery("BD1.mdb", requete)
                i = 0
                Do
                    requete = "INSERT INTO `Table1` (`adresses`, `valeurs`) VALUES ('%MW" & i & "'," & i & ");"
                    TData.RequeteNonQuery("BD1.mdb", requete)
                    i = i + 1
                Loop Until i > 999
                i = 0
                Do
                    requete = "INSERT INTO `Table1` (`adresses`, `valeurs`) VALUES ('%M" & i & "',0);"
                    TData.RequeteNonQuery("BD1.mdb", requete)
                    i = i + 1
                Loop Until i > 200
                Cursor = Cursors.Default
                MessageBox.Show("Votre base de donnée de variable a était crée.", "Fin!", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End If
            ' An existing log is renamed with an unpadded year.month.day.hour.minute. prefix. The
            ' appending write in DataReceived then starts a new file.
            fileExists = File.Exists(filename)
            If fileExists = False Then
                FileOpen(1, filename, OpenMode.Output)
                FileClose(1)
            Else
                My.Computer.FileSystem.RenameFile(filename, Date.Now.Year & "." & Date.Now.Month & "." & Date.Now.Day & "." & Date.Now.Hour & "." & Date.Now.Minute & "." & filename)
            End If
            ' Runs only after the list, the database and the log are ready. An exception anywhere
            ' above skips it and only shows a message.
            Bgndserveur.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub Bgndserveur_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Bgndserveur.DoWork
        Call serveur_tcp_ip.modbus()
    End Sub
    Private Sub VisuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisuToolStripMenuItem.Click
        Base_access.Show()
    End Sub
    Private Sub DebugToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DebugToolStripMenuItem.Click
        My.Forms.Debug.Show()
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Keeps the previous text while debugtxt is empty, then moves the caret to the end.
        If debugtxt <> vbNullString Then Txtactivity.Text = debugtxt
        My.Application.DoEvents()
        Txtactivity.SelectionStart = Txtactivity.Text.Length
    End Sub
    Private Sub txtnumport_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtnumport.TextChanged
        port = Val(txtnumport.Text)
    End Sub
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        If SerialPort1.IsOpen = False Then
            ToolStripStatusLabel1.Text = "COM1 Fermé"
            ToolStripStatusLabel1.BackColor = Color.Red
            Exit Sub
        End If
        If interlock = False Then
            interlock = True
            debugtxt = vbNullString
            Dim TrameRecue() As Byte
            Dim nbrecu As Integer = SerialPort1.BytesToRead
            ' Always gives at least indices 0 to 8, so the fixed-position reads below stay in
            ' range even for short frames.
            ReDim TrameRecue(Math.Max(nbrecu, 8))
            SerialPort1.Read(TrameRecue, 0, nbrecu)
            Dim i As Integer = 0
            For i = 0 To nbrecu - 1
                debugtxt &= "[" & TrameRecue(i) & "]"
            Next
            debugtxt = "RX<==  " & debugtxt & vbCrLf
            Dim valeurcom As Long = 0
            Dim ADRESSE_DB1_B As Integer = 0
            Dim ADRESSE_DB1_A As Integer = 0
            Dim ADRESSE_DB1 As Integer = 0
            Dim NBMOT As Integer = 0
            Dim valeur1 As Integer = 0
            Dim valeur2 As Integer = 0
            Dim nbmot_b As Integer = 0
            Dim nbmot_a As Integer = 0
            Dim i2 As Integer = 0
            ' The start address and register count are big-endian: bytes 0 and 10 give address 10.
            ADRESSE_DB1_B = TrameRecue(2) * 256
            ADRESSE_DB1_A = TrameRecue(3) Mod 256
            nbmot_b = TrameRecue(4) * 256
            nbmot_a = TrameRecue(5) Mod 256
            ADRESSE_DB1 = ADRESSE_DB1_B + ADRESSE_DB1_A
            NBMOT = nbmot_a + nbmot_b
            ' Frames under 8 bytes, or reads whose byte count would not fit the one-byte count
            ' field (NBMOT = 128 needs 256), get function code 0, so none of the branches below
            ' runs.
            If nbrecu < 8 OrElse (TrameRecue(1) = 3 AndAlso NBMOT * 2 > Byte.MaxValue) Then TrameRecue(1) = 0
            If TrameRecue(1) = 3 Then 'Lecture 
                ' The reply holds address, function, byte count, NBMOT*2 data bytes and 2 CRC
                ' bytes: NBMOT*2+5 bytes at indices 0 to NBMOT*2+4.
                Dim ValOutRS((NBMOT * 2) + 4) As Byte
                ValOutRS(0) = TrameRecue(0)
                ValOutRS(1) = TrameRecue(1)
                ValOutRS(2) = NBMOT * 2
                i2 = 3
                debugtxt = Date.Now & vbTab & "Recu" & vbTab & "Lecture du mot :%MW" & ADRESSE_DB1 & "(:" & NBMOT & ")" & vbCrLf & debugtxt
                For i = 0 To NBMOT - 1
                    Dim nomvar As String = "%MW" & ADRESSE_DB1 + i
                    ' Looks up the name, whose value is the next element. An unknown register is
                    ' appended with 1234 and answered with 1234.
                    Dim IndexVar As Integer = Array.IndexOf(LesDonnees, nomvar)
                    If IndexVar < 0 Then
                        ReDim Preserve LesDonnees(LesDonnees.Length + 1)
                        LesDonnees(LesDonnees.Length - 2) = nomvar
                        LesDonnees(LesDonnees.Length - 1) = 1234
                        valeurcom = 1234
                    Else
                        valeurcom = LesDonnees(IndexVar + 1)
                    End If
                    ' Negative values become their 16-bit two's complement. Str(-5) is "-5",
                    ' giving 65536-5 = 65531, sent as 255 and 251.
                    If Str(valeurcom)(0) = "-" Then
                        valeurcom = Str(valeurcom).Replace("-", "")
                        valeurcom = 65536 - valeurcom
                    End If
                    ' High byte first: 1000 is sent as 3 and 232.
                    ValOutRS(i2) = valeurcom \ 256
                    ValOutRS(i2 + 1) = valeurcom Mod 256
                    debugtxt = Date.Now & vbTab & "Prepare l'envoi" & vbTab & "Du mot %MW" & ADRESSE_DB1 + i & " égale à " & valeurcom & vbCrLf & debugtxt

                    i2 = i2 + 2
                Next
                Dim Byte2Str As String = Nothing
                ' Builds a string from indices 0 to NBMOT*2+2, the NBMOT*2+3 bytes before the CRC
                ' slot, for CRC16.CRC_16.
                For i = 0 To (NBMOT * 2 + 2)
                    Byte2Str &= Chr(ValOutRS(i))
                Next
                CRC16.CRC_16(Byte2Str, (NBMOT * 2) + 3)
                ' The CRC is written high byte first, from CRC_High and CRC_Low as read after the
                ' call.
                ValOutRS((NBMOT * 2) + 3) = CRC_High
                ValOutRS((NBMOT * 2) + 4) = CRC_Low
                SerialPort1.Write(ValOutRS, 0, (NBMOT * 2) + 5)
            End If
            ' Function 16 takes only the first register value, bytes 7 and 8, after the byte count
            ' in byte 6. It updates Table1 in BD1.mdb, not LesDonnees.
            If TrameRecue(1) = 16 Then 'ecriture
                valeur1 = TrameRecue(7) * 256 : valeur2 = TrameRecue(8) Mod 256
                valeurcom = valeur1 + valeur2
                ' Converts to signed 16 bits: 65531 becomes -5, the reverse of the read path.
                If valeurcom > 32767 Then valeurcom = valeurcom - 65536
                TData.RequeteNonQuery("BD1.mdb", "UPDATE Table1 SET Table1.valeurs = " & valeurcom & " WHERE (((Table1.adresses)='%MW" & ADRESSE_DB1 & "'));")
                debugtxt = Date.Now & "Recu" & vbTab & "Ecriture du mot :%MW" & ADRESSE_DB1 & vbCrLf & debugtxt
            End If
            ' Function 6 carries its value in bytes 4 and 5, where function 3 has the count. It
            ' stores the value in LesDonnees, appending the pair when the name is missing.
            If TrameRecue(1) = 6 Then 'ecriture
                valeur1 = TrameRecue(4) * 256 : valeur2 = TrameRecue(5) Mod 256
                valeurcom = valeur1 + valeur2
                If valeurcom > 32767 Then valeurcom = valeurcom - 65536
                Dim IndexVar As Integer = Array.IndexOf(LesDonnees, "%MW" & ADRESSE_DB1)
                If IndexVar < 0 Then
                    ReDim Preserve LesDonnees(LesDonnees.Length + 1)
                    LesDonnees(LesDonnees.Length - 2) = "%MW" & ADRESSE_DB1
                    LesDonnees(LesDonnees.Length - 1) = valeurcom
                Else
                    LesDonnees(IndexVar + 1) = valeurcom
                End If
                debugtxt = Date.Now & "Recu" & vbTab & "Ecriture du mot :%MW" & ADRESSE_DB1 & vbCrLf & debugtxt
            End If
            ' Appends this frame's trace to the log. Timer1 shows the same text.
            My.Computer.FileSystem.WriteAllText(filename, debugtxt, True, Encoding.Unicode)
            motdecom = motdecom + 1
            ' The request counter is also stored as the value of %MW10, when the list holds it.
            Dim varnbcom As Integer = Array.IndexOf(LesDonnees, "%MW10") + 1
            If varnbcom > 0 Then LesDonnees(varnbcom) = motdecom
            ' The flag is cleared between closing and reopening the port. After a handled frame
            ' the block below then closes and reopens the port a second time.
            SerialPort1.Close()
            interlock = False
            SerialPort1.Open()
            ToolStripStatusLabel1.Text = "COM1 Ouvert"
            ToolStripStatusLabel1.BackColor = Color.Green
        End If
        ' A call that found the flag set leaves the port and the flag to the running handler.
        If interlock = False Then
            SerialPort1.Close()
            SerialPort1.Open()
        End If
    End Sub
    Private Sub OuvertureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OuvertureToolStripMenuItem.Click
        Try
            ' Opening the port from the menu deletes the log in the application directory first.
            ' Any failure is reported and the status label stays unchanged.
            Dim fichier As String = My.Application.Info.DirectoryPath & "\" & filename
            If My.Computer.FileSystem.FileExists(fichier) Then My.Computer.FileSystem.DeleteFile(fichier, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            SerialPort1.Open()
            ToolStripStatusLabel1.Text = "COM1 Ouvert"
            ToolStripStatusLabel1.BackColor = Color.Green
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub FermetureCOM1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FermetureCOM1ToolStripMenuItem.Click
        SerialPort1.Close()
        ToolStripStatusLabel1.Text = "COM1 Fermé"
        ToolStripStatusLabel1.BackColor = Color.Red
    End Sub
    Private Sub SerialPort1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles SerialPort1.Disposed

    End Sub
    Private Sub Txtactivity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Txtactivity.TextChanged
        ' Each activity update writes the counter into txtnumport, whose TextChanged handler
        ' passes its numeric value to port.
        txtnumport.Text = motdecom
    End Sub
    Private Sub PoliceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PoliceToolStripMenuItem.Click
        FontDialog1.ShowApply = True
        FontDialog1.ShowColor = True
        ' The text box takes the chosen font and colour in the Apply handler below.
        FontDialog1.ShowDialog()
    End Sub
    Private Sub FontDialog1_Apply(ByVal sender As Object, ByVal e As System.EventArgs) Handles FontDialog1.Apply
        Txtactivity.Font = FontDialog1.Font
        Txtactivity.ForeColor = FontDialog1.Color
    End Sub
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' Each speed item sets VitCom and the port's baud rate in the same way. The new rate
        ' applies to the port object whether or not it is open.
        VitCom = 9600
        SerialPort1.BaudRate = VitCom
    End Sub
    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        VitCom = 19200
        SerialPort1.BaudRate = VitCom
    End Sub
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        VitCom = 57600
        SerialPort1.BaudRate = VitCom
    End Sub
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        VitCom = 115200
        SerialPort1.BaudRate = VitCom
    End Sub
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        VitCom = 128000
        SerialPort1.BaudRate = VitCom
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        VitCom = 400000
        SerialPort1.BaudRate = VitCom
    End Sub
End Class
