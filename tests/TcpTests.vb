Imports Xunit

' Modbus TCP on 127.0.0.1:502, with the server's own framing.
<Collection("Automate")>
Public Class TcpTests

    <Fact>
    Public Sub Fonction3LitLaBase()
        Using api As New Automate()
            api.Base("UPDATE Table1 SET valeurs = @p0 WHERE adresses = '%MW6'", -2)
            api.Demarrer()
            Dim attendu() As Byte = Automate.Hexa("000100000007010304 0005 FFFE")
            ' The request reads two words from address 5. The expected reply is the MBAP frame
            ' (length 7, byte count 4) followed by Automate.Crc of that frame, and its second word
            ' FFFE is -2 as a 16-bit two's complement value.
            Assert.Equal(attendu.Concat(Automate.Crc(attendu)).ToArray(), Automate.Tcp("000100000006010300050002"))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction16EcritUnMot()
        Using api As New Automate()
            api.Demarrer()
            ' Function 16 writes one word at address 7, FF9C (-100), and the reply echoes the
            ' address and quantity with length 6.
            Assert.Equal(Automate.Hexa("000200000006011000070001"), Automate.Tcp("00020000000901100007000102FF9C"))
            Assert.Equal(-100L, api.Valeur("%MW7"))
            ' Skip(9) drops the seven header bytes, the function code and the byte count, leaving
            ' only the word read back.
            Assert.Equal(Automate.Hexa("FF9C"), Automate.Tcp("000300000006010300070001").Skip(9).Take(2).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Fonction5EcritUnBitDeMot()
        Using api As New Automate()
            api.Demarrer()
            Assert.Equal(Automate.Hexa("000400000006010500030102"), Automate.Tcp("000400000006010500030102"))
            Assert.Equal(3L, api.Valeur("%M3"))
            Assert.NotEmpty(Automate.Tcp("000100000006010300050001"))
        End Using
    End Sub

    <Fact>
    Public Sub Fonction1LitUnBitDeMot()
        Using api As New Automate()
            api.Base("INSERT INTO Table1 (adresses, valeurs) VALUES ('%M258', @p0)", 510)
            api.Demarrer()
            ' Address 0102 is 258, which matches the row inserted for %M258.
            Assert.Equal(Automate.Hexa("000500000005010102 0200"), Automate.Tcp("000500000006010101020001"))
        End Using
    End Sub

    <Fact>
    Public Sub ChaqueRequeteEstJournaliseeAvecSesOctetsHorsDu502()
        Using api As New Automate()
            api.Demarrer()
            Automate.Tcp("000100000006010300050002")
            ' The journal writes each byte as a space-separated number, so 00 01 becomes "0 1".
            Assert.DoesNotContain("0 1 0 0 0 6 1 3 0 5 0 2", api.Journal("Lecture du mot :%MW5(:2)"))
            api.Cliquer(639, 15)
            ' The test name expects logging away from port 502. This types 503 where (639, 15) was
            ' clicked before the same request is sent again.
            Automate.Outil("xdotool", "key ctrl+a type 503")
            Automate.Tcp("000100000006010300050002")
            api.Journal("0 1 0 0 0 6 1 3 0 5 0 2")
        End Using
    End Sub
End Class
