Imports System.IO
Imports Xunit

' Modbus RTU on COM1: the test is the master on the other end of the socat cable.
<Collection("Automate")>
Public Class SerieTests

    Private Shared Function Trame(ByVal hexa As String) As String
        Return hexa & BitConverter.ToString(Automate.Crc(Automate.Hexa(hexa))).Replace("-", "")
    End Function

    Private Shared Function Reponse(ByVal hexa As String) As Byte()
        Return Automate.Hexa(Trame(hexa))
    End Function

    <Fact>
    Public Sub OuvertureRepondEtEffaceLeJournalFermetureCoupe()
        Using automate As New Automate()
            automate.Demarrer()
            Assert.True(File.Exists(automate.Chemin("debug.log")))
            automate.OuvrirCOM1()
            Assert.NotEmpty(automate.Serie(Trame("010300000001")))
            automate.Cliquer(225, 16)
            Assert.Empty(automate.Serie(Trame("010300000001")))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction3LitLesValeursDuFichierEtAjouteLesAdressesInconnues()
        Using automate As New Automate("%MW0;5;" & vbCrLf & "%MW1;-1;" & vbCrLf & "%MW10;0;" & vbCrLf)
            automate.Demarrer()
            automate.OuvrirCOM1()
            Assert.Equal(Reponse("0103040005FFFF"), automate.Serie("010300000002C40B"))
            Assert.Equal(Reponse("010302007B"), automate.Serie(Trame("010300630001")))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction6EcritEnMemoireSansRepondre()
        Using automate As New Automate()
            automate.Demarrer()
            automate.OuvrirCOM1()
            Assert.Empty(automate.Serie(Trame("01060003FF9C")))
            Assert.Equal(Reponse("010302FF9C"), automate.Serie(Trame("010300030001")))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction16EcritLePremierRegistreDansLaBase()
        Using automate As New Automate()
            automate.Demarrer()
            automate.OuvrirCOM1()
            automate.Serie(Trame("01100004000102FF9C"))
            Assert.Equal(-100L, automate.Valeur("%MW4"))
            Assert.NotEmpty(automate.Serie(Trame("010300000001")))
        End Using
    End Sub

    <Fact>
    Public Sub ChaqueTrameCompteDansMW10MaisLesTramesCourtesOuTropLonguesNeRecoiventRien()
        Using automate As New Automate()
            automate.Demarrer()
            automate.OuvrirCOM1()
            Assert.Empty(automate.Serie("010300"))
            Assert.Empty(automate.Serie(Trame("010300000080")))
            Assert.Equal(Reponse("0103020002"), automate.Serie(Trame("0103000A0001")))
        End Using
    End Sub

    <Fact>
    Public Sub VitesseArriveSurLaLigne()
        Using automate As New Automate()
            automate.Demarrer()
            automate.OuvrirCOM1()
            Assert.Contains("speed 19200 baud", Automate.Outil("stty", "-F " & automate.Chemin("COM1")))
            automate.Cliquer(398, 16)
            automate.Cliquer(424, 83)
            Assert.Contains("speed 57600 baud", Automate.Outil("stty", "-F " & automate.Chemin("COM1")))
        End Using
    End Sub

    <Fact>
    Public Sub LeTraficVaDansLeJournal()
        Using automate As New Automate()
            automate.Demarrer()
            automate.OuvrirCOM1()
            automate.Serie("010300000002C40B")
            Assert.Contains("Lecture du mot :%MW0(:2)", automate.Journal("RX<==  [1][3][0][0][0][2][196][11]"))
        End Using
    End Sub
End Class
