Option Strict Off
Option Explicit On 
Imports System.IO
Imports System.Net.Sockets
Imports System.Net


Module serveur_tcp_ip

    'Basé sur un exemple de microsoft....

    '' Garde en mémoire les dernier évènement sur l'API, un peu comme un log....
    Public filename As String = "debug.log"

    Public debugtxt As String = Nothing

    Public interlock As Boolean

    'Variable partagée avec le formulaire..
    Public port As Integer


    Sub modbus()

        Dim i As Integer, j As Integer, k As Integer

        '' Will listen for requests on the local adress, at the correct port
        Try
            Dim server As New TcpListener(IPAddress.Any, port)

            ''Attend modbus (IP/TCP?) 
            Application.DoEvents()

            Dim boucle As Boolean

            '' Start listening for request..

            If boucle = False Then
                server.Start()
            End If

            Application.DoEvents()

            boucle = True

            ''Buffer
            '' put it larger..
            Dim request(512) As Byte

            ''pas obligé, juste fichier de log...
            Dim data As String = Nothing

            ''Data interne, pour faire la liaison, 
            ''ou on pourrais accéder directement par TData.ChangeX

            ''niveau optimisation ca risque de poser souci...
            Dim adr As New Base_access

            ''ma cde chinoise a commandé avant que j'ai appelé la fct...
            Application.DoEvents()

            While True
                '' Buffer for reading data

                ''Signale seulement que quelqu'un accéde...
                ''voir accept tcp liants -debutmodbus.

                If interlock = False Then
                    interlock = True
                    Application.DoEvents()

                    Console.Write("Waiting for a connection... ")

                    ''On accept le client TCP/IP....

                    ''Synchrone donc cale..
                    Dim client As TcpClient = server.AcceptTcpClient()

                    Console.WriteLine("Connected!")

                    data = Nothing

                    '' Get a stream object for reading and writing
                    Dim stream As NetworkStream = client.GetStream()

                    ''On lit dans le tableau... (pcq tout peut arriver...)

                    stream.Read(request, 0, request.Length)
                    '  1  2  3  4  5  6  7  8  9  10   11 12   13 14

                    '' Lecture 1 a 12
                    'ADR sur 3 et 4, 4 est le nombre de mots, 3 chez Moi ca vaux 0
                    '7 pour la command 03 (read holding registers)
                    '7 pour write holding registers...


                    '' 1 à 4 ID, transaction ID et protocol id, de
                    ''5 à 6 taille des données ecrites/lues
                    ''7: commande



                    Dim valeurLue As Long
                    Dim o As Integer, u As Integer
                    Dim p As Integer, t As Integer
                    Dim valeurEcrite As Long

                    ''Total de mots/bits a traiter:

                    'Lecture...
                    If request(7) <> 3 Then
                        Console.WriteLine("benoui") '' Le client veut quelque chose d'autre que des données
                    End If

                    valeurEcrite = 0
                    o = 0
                    u = 0
                    k = 0
                    p = 0
                    t = 0

                    i = 0
                    j = 0


                    o = request(8) * 256 '' Adresse du premier mot 
                    u = request(9) Mod 256
                    p = request(10) * 256 '' nb de mot à ecrire...
                    t = request(11) Mod 256

                    k = o + u ''Adresse du premier mot

                    j = p + t ''nombre de mots à traiter
                    ''Minimum limité a 32767, mais oon s'en fou...


                    Dim Reponse(j * 2 + 10) As Byte


                    i = 0


                    '1 2 3 4 5 6   7 8 9 10 11 12 13 14 15 - 16
                    '0 0 0 0  0 (
                    '10 RESPONSE
                    '99 ID?
                    '3 Fonction,,
                    '8  nb de BIT lus...., 115, 230,10,1

                    For i = 0 To 10
                        Reponse(i) = request(i)  ''Byte array copy
                    Next i

                    If Reponse(7) = 3 Then '' Function code : Read Holding Registers

                        Reponse(5) = (j * 2 + 3) Mod 256 ''taille: unité, fonction, nombre d'octets et les mots (sans le CRC)
                        Reponse(8) = (j * 2) Mod 256 ''nombre d'octet a traiter, 2 par mot
                        u = 9

                        ''au lieu de 8 * par 2(j) (2 octet par mot)...
                        '' DE 0 AU NB  de Mots....
                        debugtxt = CStr(Date.Now) + vbTab + "Recu" + vbTab + "Lecture du mot :%MW" + CStr(k) & "(:" & j & ")" & vbNewLine + debugtxt

                        For i = 0 To j - 1

                            valeurLue = TData.ReadData("BD1.mdb", "SELECT Table1.valeurs FROM Table1 WHERE (((Table1.adresses)='%MW" + CStr(k + i) & "'));")


                            '' A cause dus signe...
                            '' bon pour du positif seul..

                            If Str(valeurLue)(0) = "-" Then
                                valeurLue = CLng(Str(valeurLue).Replace("-", ""))
                                valeurLue = 65536 - valeurLue
                            End If

                            Reponse(u) = CByte(valeurLue \ 256)
                            Reponse(u + 1) = CByte(valeurLue Mod 256)

                            debugtxt = CStr(Date.Now) + vbTab + "Prepare l'envoi" + vbTab + "Du mot %MW" + CStr(k + i) & " égale à " & valeurLue & vbNewLine + debugtxt

                            u = u + 2 ''de deux en deux octets...

                        Next i


                        Dim chaine As String

                        chaine = Nothing


                        ''Byte array copy jusqu'à octet 2 avant fin 
                        For i = 0 To Reponse.Length - 3

                            chaine += Chr(Reponse(i))

                        Next i

                        CRC16.CRC_16(chaine, Reponse.Length - 2)

                        Reponse(Reponse.Length - 2) = CRC16.CRC_High
                        Reponse(Reponse.Length - 1) = CRC16.CRC_Low

                        '' Envoi du bits...

                        stream.Write(Reponse, 0, Reponse.Length)

                    End If

                    '' Permet de demander l'écriture de mots
                    'Ecriture..
                    If Reponse(7) = 16 Then

                        ''On ne traite qu'un mot en EC a la fois..
                        ''On traite a la volée
                        t = request(13) * 256
                        u = request(14) Mod 256

                        valeurEcrite = t + u

                        ''Gestion du sens ie du double complement (>32767 *2)

                        If valeurEcrite > 32767 Then
                            valeurEcrite -= 65536
                        End If


                        TData.RequeteNonQuery("BD1.mdb", "UPDATE Table1 SET Table1.valeurs = " & CStr(valeurEcrite) & " WHERE (((Table1.adresses)='%MW" & CStr(k) & "'));")
                        debugtxt = CStr(Date.Now) + "Recu" + vbTab + "Ecriture du mot :%MW" + CStr(k) + vbNewLine + debugtxt

                        ''Acquittement: l'en-tête, la fonction, l'adresse et le nombre de mots (taille 6)
                        Dim acquit() As Byte = {request(0), request(1), request(2), request(3), 0, 6, request(6), request(7), request(8), request(9), request(10), request(11)}
                        stream.Write(acquit, 0, acquit.Length)

                    End If


                    ''Permet de demander la lecture ou l'écriture du bit de mot!
                    ''Fonction f, lecture
                    If Reponse(7) = 1 Then

                        TData.RequeteQuery("BD1.mdb", "Table1", "SELECT Table1.valeurs FROM Table1 WHERE (((Table1.adresses)='%M" + CStr(k) & "'));", adr.DataGrid1)
                        valeurLue = adr.DataGrid1(0, 0)

                        debugtxt = CStr(Date.Now) + vbTab + "Recu" + vbTab + "Lecture du bit de mot :%M" + CStr(k) & vbNewLine + debugtxt

                        ''Création de la valeur du mot 
                        ' 0  1 2    3 4     5   6 7 8 9  10 1 2(3 4, 5)   6 7
                        ''9 FF 3    5 0    6    H L H L   3 4          17 19

                        ''Mot d'écriture de 12 octets 0 à 11
                        ''27 00 5    1 0    6    ff 0 ff 0  0  

                        '29 ff 1    3  0  xx     

                        Reponse(8) = 2
                        '' Il retourne un mot de 2 octets de courte durée sur mon Api
                        'donc renvoyé ainsi (signé???)0 01
                        'ff 0 ff 0  supose on a un bit à 0 ou 1
                        ''Il y a 5 bits par octet si 5 bit, 01011

                        Reponse(9) = CByte(valeurLue / 255)
                        Reponse(10) = 0
                        Reponse(5) = 5 ''taille: unité, fonction, nombre d'octets et le mot

                        stream.Write(Reponse, 0, 11)

                        debugtxt = CStr(Date.Now) + vbTab + "Envoi" + vbTab + "Le bit de mot :%M" + CStr(k) & " est égale à " & valeurLue & vbNewLine + debugtxt

                    End If


                    '09/08/2005
                    '06/10/2005
                    If Reponse(7) = 5 Then

                        ''On ne traite qu'un mot en EC a la fois..
                        ''On traite a la volée
                        t = request(11)
                        u = request(10)

                        valeurEcrite = t + u

                        TData.RequeteNonQuery("BD1.mdb", "UPDATE Table1 SET Table1.valeurs = " & CStr(valeurEcrite) & " WHERE (((Table1.adresses)='%M" & CStr(k) & "'));")
                        debugtxt = CStr(Date.Now) + "Recu" + vbTab + "Ecriture du bit de mot :%M" + CStr(k) + vbNewLine + debugtxt

                        ''Acquittement: la réponse reprend la demande
                        stream.Write(request, 0, 12)

                    End If


                    'WriteSingleBit August 31st 2005
                    'aioût 2005:FIN

                    'octobre 2005:

                    'Permet de demander l'écriture du bits du mot
                    'AVOS  ''Compatible sous 502 (05) car rendue compatible ecriture...

                    If port <> 502 Then

                        For i = 0 To request.Length - 6
                            debugtxt = debugtxt + (CStr(request(i)) & " ")
                            If Val(request(i)) + Val(request(i + 1)) + Val(request(i + 2)) + Val(request(i + 3)) + Val(request(i + 4)) + Val(request(i + 5)) = 0 Then Exit For
                        Next i

                        debugtxt = debugtxt + vbNewLine
                    End If

                    'end 06/10/2005


                    ''endif (reading)
                    Console.WriteLine(String.Format("Sent: {0}", data))

                    '' Shutdown and end connection
                    client.Close()

                    Application.DoEvents()

                    My.Computer.FileSystem.WriteAllText(filename, debugtxt, False, System.Text.Encoding.Unicode)

                    interlock = False
                End If

            End While
            ''endwhile

            Application.DoEvents()

        Catch e As SocketException

            Application.DoEvents()

            ''Ecrit l'erreur soit...
            Console.WriteLine("SocketException: {0}", e)
            debugtxt = debugtxt + "SocketException: " + e.Message + vbNewLine

        End Try


        ''Ecris les erreurs en plus des infos...

        My.Computer.FileSystem.WriteAllText(filename, debugtxt, False, System.Text.Encoding.Unicode)

    End Sub


End Module
