Option Strict Off
Option Explicit On
Imports System.Data.OleDb

'''<summary>
'''Jeu de données de BD1.mdb : la table Table1 (adresses texte, valeurs Short).
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
Partial Public Class BD1DataSet
    Inherits Global.System.Data.DataSet

    Public Sub New()
        MyBase.New()
        Me.DataSetName = "BD1DataSet"
        Dim table As New Global.System.Data.DataTable("Table1")
        table.Columns.Add("adresses", GetType(String))
        table.Columns.Add("valeurs", GetType(Short))
        Me.Tables.Add(table)
    End Sub

    Public ReadOnly Property Table1() As Global.System.Data.DataTable
        Get
            Return Me.Tables("Table1")
        End Get
    End Property
End Class

Namespace BD1DataSetTableAdapters

    '''<summary>
    '''Lit adresses et valeurs de Table1 par My.Settings.BD1ConnectionString.
    '''</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class Table1TableAdapter
        Inherits Global.System.ComponentModel.Component

        Private _clearBeforeFill As Boolean = True

        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                Me._clearBeforeFill = value
            End Set
        End Property

        Public Overridable Function Fill(ByVal dataTable As Global.System.Data.DataTable) As Integer
            Dim connexion As New OleDbConnection(My.Settings.BD1ConnectionString)
            If Me.ClearBeforeFill Then dataTable.Clear()
            Try
                connexion.Open()
                Return New OleDbDataAdapter(New OleDbCommand("SELECT adresses, valeurs FROM Table1", connexion)).Fill(dataTable)
            Finally
                connexion.Close()
            End Try
        End Function
    End Class
End Namespace
