Imports System.IO
Imports Xunit

<Collection("Automate")>
Public Class FenetresTests

    ''' <summary>
    ''' %MW0 at 5 and %MW10 at 0, one "address;value;" line each, ending in CRLF.
    ''' </summary>
    Private Const Valeurs As String = "%MW0;5;" & vbCrLf & "%MW10;0;" & vbCrLf

    <Fact>
    Public Sub FermerAvecOuiSauvegardeLesValeursEtLesRelit()
        Using api As New Automate(Valeurs)
            File.WriteAllText(api.Chemin("ValeuresAPI.Back.txt"), "ancienne")
            api.Demarrer()
            api.OuvrirCOM1()
            ' Function 6 writes 7 to register 3; the answer is not checked.
            api.Serie(Automate.Trame("010600030007"))
            api.Fermer("Return")
            Assert.Equal(Valeurs, File.ReadAllText(api.Chemin("ValeuresAPI.Back.txt")))
            ' After Yes, the old ValeuresAPI.txt text is in the back file, %MW10 has counted the
            ' one frame, and %MW3 is added at the end.
            Assert.Equal({"%MW0;5;", "%MW10;1;", "%MW3;7;"}, File.ReadAllLines(api.Chemin("ValeuresAPI.txt")))

            api.Demarrer()
            api.OuvrirCOM1()
            ' Only the first five bytes are compared, leaving out the CRC: %MW3 reads back as 7
            ' after the restart.
            Assert.Equal(Automate.Hexa("0103020007"), api.Serie(Automate.Trame("010300030001")).Take(5).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FermerAvecNonLaisseLesFichiers()
        Using api As New Automate(Valeurs)
            api.Demarrer()
            api.OuvrirCOM1()
            api.Serie(Automate.Trame("010600030007"))
            api.Fermer("Tab space")
            Assert.Equal(Valeurs, File.ReadAllText(api.Chemin("ValeuresAPI.txt")))
            Assert.False(File.Exists(api.Chemin("ValeuresAPI.Back.txt")))
        End Using
    End Sub
End Class
