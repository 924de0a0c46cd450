Imports System.IO
Imports Xunit

' Modbus RTU on COM1: the test is the master on the other end of the socat cable.
<Collection("Automate")>
Public Class SerieTests

    ''' <summary>
    ''' The expected answer as bytes: the hex with its CRC appended.
    ''' </summary>
    Private Shared Function Reponse(ByVal hexa As String) As Byte()
        Return Automate.Hexa(Automate.Trame(hexa))
    End Function

    <Fact>
    Public Sub OuvertureRepondEtEffaceLeJournalFermetureCoupe()
        Using api As New Automate()
            api.Demarrer()
            Assert.True(File.Exists(api.Chemin("debug.log")))
            api.OuvrirCOM1()
            Assert.NotEmpty(api.Serie(Automate.Trame("010300000001")))
            ' After the click at x 225 the same request gets no answer at all.
            api.Cliquer(225, 16)
            Assert.Empty(api.Serie(Automate.Trame("010300000001")))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction3LitLesValeursDuFichierEtAjouteLesAdressesInconnues()
        Using api As New Automate("%MW0;5;" & vbCrLf & "%MW1;-1;" & vbCrLf)
            api.Demarrer()
            api.OuvrirCOM1()
            ' Two registers from 0: 0005 and FFFF, which is -1 in 16 bits; the request is written
            ' out with its CRC, C40B.
            Assert.Equal(Reponse("0103040005FFFF"), api.Serie("010300000002C40B"))
            ' Register 0x63 = 99 is not in the file and reads 04D2 = 1234.
            Assert.Equal(Reponse("01030204D2"), api.Serie(Automate.Trame("010300630001")))
            Assert.Equal(Reponse("0103040005FFFF"), api.Serie("010300000002C40B"))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction6EcritEnMemoireSansRepondre()
        Using api As New Automate()
            api.Demarrer()
            api.OuvrirCOM1()
            ' Function 6 gets no answer, yet register 3 then reads FF9C, -100 in 16 bits.
            Assert.Empty(api.Serie(Automate.Trame("01060003FF9C")))
            Assert.Equal(Reponse("010302FF9C"), api.Serie(Automate.Trame("010300030001")))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction16EcritLePremierRegistreDansLaBase()
        Using api As New Automate()
            api.Demarrer()
            api.OuvrirCOM1()
            api.Serie(Automate.Trame("01100004000102FF9C"))
            ' Function 16 from register 4, one register, two bytes FF9C: the base holds -100 for
            ' %MW4, and the port still answers afterwards.
            Assert.Equal(-100L, api.Valeur("%MW4"))
            Assert.NotEmpty(api.Serie(Automate.Trame("010300000001")))
        End Using
    End Sub

    <Fact>
    Public Sub ChaqueTrameCompteDansMW10MaisLesTramesCourtesOuTropLonguesNeRecoiventRien()
        Using api As New Automate()
            api.Demarrer()
            api.OuvrirCOM1()
            Assert.Empty(api.Serie("010300"))
            ' 0x80 = 128 registers asked: no answer.
            Assert.Empty(api.Serie(Automate.Trame("010300000080")))
            ' %MW10 (0x0A) reads 2: the two unanswered frames were counted.
            Assert.Equal(Reponse("0103020002"), api.Serie(Automate.Trame("0103000A0001")))
        End Using
    End Sub

    <Fact>
    Public Sub VitesseArriveSurLaLigne()
        Using api As New Automate()
            api.Demarrer()
            api.OuvrirCOM1()
            ' After opening, the line runs at 19200; the menu click and then the item at 424, 83
            ' bring it to 57600 on the line.
            Assert.Contains("speed 19200 baud", Automate.Outil("stty", "-F " & api.Chemin("COM1")))
            api.Cliquer(398, 16)
            api.Cliquer(424, 83)
            Assert.Contains("speed 57600 baud", Automate.Outil("stty", "-F " & api.Chemin("COM1")))
        End Using
    End Sub

    <Fact>
    Public Sub LeTraficVaDansLeJournal()
        Using api As New Automate()
            api.Demarrer()
            api.OuvrirCOM1()
            api.Serie("010300000002C40B")
            ' The log writes bytes in decimal: [196][11] is the C4 0B CRC.
            Assert.Contains("Lecture du mot :%MW0(:2)", api.Journal("RX<==  [1][3][0][0][0][2][196][11]"))
        End Using
    End Sub
End Class
