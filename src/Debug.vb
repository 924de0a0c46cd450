''' <summary>
''' Each timer tick copies serveur_tcp_ip.debugtxt into Txtactivity, then puts the caret after its
''' last character.
''' </summary>
Public Class Debug

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Txtactivity.Text = serveur_tcp_ip.debugtxt
        My.Application.DoEvents()
        Txtactivity.SelectionStart = Txtactivity.Text.Length
    End Sub
End Class
