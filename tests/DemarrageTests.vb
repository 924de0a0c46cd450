Imports System.IO
Imports Xunit

<Collection("Automate")>
Public Class DemarrageTests

    <Fact>
    Public Sub PremierDemarrageCreeLaBaseEtLeJournalPuisLeSecondRenommeLeJournal()
        Using api As New Automate(avecBase:=False)
            api.Demarrer(premiereFois:=True)
            Assert.Equal(1201L, api.Base("SELECT COUNT(*) FROM Table1"))
            ' Rows %MW0 to %MW999, each holding its own number as value.
            Assert.Equal(1000L, api.Base("SELECT COUNT(*) FROM Table1 WHERE adresses = '%MW' || valeurs AND valeurs BETWEEN 0 AND 999"))
            ' 201 further rows, all at 0, not %MW, whose text from the third character is a number
            ' 0 to 200; with the 1000 above that makes the 1201.
            Assert.Equal(201L, api.Base("SELECT COUNT(*) FROM Table1 WHERE adresses LIKE '%M_%' AND adresses NOT LIKE '%MW%' AND valeurs = 0 AND CAST(SUBSTR(adresses, 3) AS INTEGER) BETWEEN 0 AND 200"))
            Assert.Equal(0L, New FileInfo(api.Chemin("debug.log")).Length)
            api.Fermer("Tab space")

            api.Demarrer()
            Dim anciens() As String = Directory.GetFiles(api.Dossier, "*debug.log").Select(AddressOf Path.GetFileName).ToArray()
            Assert.Single(anciens)
            ' The second start renames the first start's log to a name beginning with the current
            ' year and four more numbers.
            Assert.Matches("^" & Date.Now.Year & "\.\d{1,2}\.\d{1,2}\.\d{1,2}\.\d{1,2}\.debug\.log$", anciens(0))
        End Using
    End Sub
End Class
