Imports System.IO
Imports Xunit

<Collection("Automate")>
Public Class FenetresTests

    Private Const Valeurs As String = "%MW0;5;" & vbCrLf & "%MW10;0;" & vbCrLf

    <Fact>
    Public Sub FermerAvecOuiSauvegardeLesValeursEtLesRelit()
        Using automate As New Automate(Valeurs)
            File.WriteAllText(automate.Chemin("ValeuresAPI.Back.txt"), "ancienne")
            automate.Demarrer()
            automate.OuvrirCOM1()
            automate.Serie("010600030007" & BitConverter.ToString(Automate.Crc(Automate.Hexa("010600030007"))).Replace("-", ""))
            automate.Fermer("Return")
            Assert.Equal(Valeurs, File.ReadAllText(automate.Chemin("ValeuresAPI.Back.txt")))
            Assert.Equal({"%MW0;5;", "%MW10;1;", "%MW3;7;"}, File.ReadAllLines(automate.Chemin("ValeuresAPI.txt")))

            automate.Demarrer()
            automate.OuvrirCOM1()
            Assert.Equal(Automate.Hexa("0103020007"), automate.Serie("010300030001" & BitConverter.ToString(Automate.Crc(Automate.Hexa("010300030001"))).Replace("-", "")).Take(5).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FermerAvecNonLaisseLesFichiers()
        Using automate As New Automate(Valeurs)
            automate.Demarrer()
            automate.OuvrirCOM1()
            automate.Serie("010600030007")
            automate.Fermer("Tab space")
            Assert.Equal(Valeurs, File.ReadAllText(automate.Chemin("ValeuresAPI.txt")))
            Assert.False(File.Exists(automate.Chemin("ValeuresAPI.Back.txt")))
        End Using
    End Sub
End Class
