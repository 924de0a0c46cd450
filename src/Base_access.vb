Public Class Base_access

    Private Sub Base_access_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Charge les lignes de Table1 dans la grille
        Me.Table1TableAdapter.Fill(Me.BD1DataSet.Table1)
    End Sub
End Class
