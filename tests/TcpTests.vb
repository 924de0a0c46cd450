Imports Xunit

' Modbus TCP on 127.0.0.1:502, with the server's own framing.
<Collection("Automate")>
Public Class TcpTests

    <Fact>
    Public Sub Fonction3LitLaBase()
        Using automate As New Automate()
            automate.Base("UPDATE Table1 SET valeurs = @p0 WHERE adresses = '%MW6'", -2)
            automate.Demarrer()
            Dim attendu() As Byte = Automate.Hexa("000100000006010302 0005 FFFE")
            Assert.Equal(attendu.Concat(Automate.Crc(attendu)).ToArray(), Automate.Tcp("000100000006010300050002"))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction16EcritUnMot()
        Using automate As New Automate()
            automate.Demarrer()
            Automate.Tcp("00020000000901100007000102FF9C")
            Assert.Equal(-100L, automate.Valeur("%MW7"))
            Assert.Equal(Automate.Hexa("FF9C"), Automate.Tcp("000300000006010300070001").Skip(9).Take(2).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Fonction5EcritUnBitDeMot()
        Using automate As New Automate()
            automate.Demarrer()
            Automate.Tcp("000400000006010500030102")
            Assert.Equal(3L, automate.Valeur("%M3"))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction1LitUnBitDeMot()
        Using automate As New Automate()
            automate.Base("UPDATE Table1 SET valeurs = @p0 WHERE adresses = '%M3'", 510)
            automate.Demarrer()
            Assert.Equal(2, Automate.Tcp("000500000006010100030001")(9))
        End Using
    End Sub

    <Fact>
    Public Sub ChaqueRequeteEstJournaliseeAvecSesOctetsHorsDu502()
        Using automate As New Automate()
            automate.Demarrer()
            Automate.Tcp("000100000006010300050002")
            Assert.DoesNotContain("0 1 0 0 0 6 1 3 0 5 0 2", automate.Journal("Lecture du mot :%MW5(:2)"))
            automate.Cliquer(639, 15)
            Automate.Outil("xdotool", "key ctrl+a type 503")
            Automate.Tcp("000100000006010300050002")
            automate.Journal("0 1 0 0 0 6 1 3 0 5 0 2")
        End Using
    End Sub
End Class
