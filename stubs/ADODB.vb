' Stand-in for the COM libraries ADODB and ADOX (Microsoft ActiveX Data Objects), which Mono
' cannot load: only the members that TData.vb uses, working on the same SQLite file as the
' System.Data.OleDb stand-in beside it.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports Mono.Data.Sqlite

Namespace Global.ADOX

    Public Class Catalog
        ' Makes the empty database file that the connection string names.
        Public Function Create(ByVal connectString As String) As Object
            SqliteConnection.CreateFile(OleDbConnection.Chemin(connectString))
            Return Nothing
        End Function
    End Class
End Namespace

Namespace Global.ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBSTR = 8
        adIDispatch = 9
        adError = 10
        adBoolean = 11
        adVariant = 12
        adIUnknown = 13
        adDecimal = 14
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adFileTime = 64
        adGUID = 72
        adBinary = 128
        adChar = 129
        adWChar = 130
        adNumeric = 131
        adUserDefined = 132
        adDBDate = 133
        adDBTime = 134
        adDBTimeStamp = 135
        adChapter = 136
        adPropVariant = 138
        adVarNumeric = 139
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
        adVarBinary = 204
        adLongVarBinary = 205
        adArray = &H2000
    End Enum

    Public Class Connection
        Private ReadOnly _connexion As New OleDbConnection()

        Public Property ConnectionString() As String
            Get
                Return _connexion.ConnectionString
            End Get
            Set(ByVal value As String)
                _connexion.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ObjectStateEnum
            Get
                Return If(_connexion.Sqlite.State = System.Data.ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Open()
            _connexion.Open()
        End Sub

        Public Sub Close()
            _connexion.Close()
        End Sub

        ' Reads the statement's columns: each field's name, and its type from the declared column type.
        Public Function Execute(ByVal commandText As String) As Recordset
            ' Only each column's name and a type guessed from its declared type name come back; no
            ' row is read, unlike ADODB, whose Execute returns a Recordset over the rows.
            Dim lecteur As SqliteDataReader = New OleDbCommand(commandText, _connexion).Sqlite.ExecuteReader()
            Dim rst As New Recordset()
            For i As Integer = 0 To lecteur.FieldCount - 1
                rst.Fields.Add(New Field(lecteur.GetName(i), TypeAdo(lecteur.GetDataTypeName(i))))
            Next
            lecteur.Close()
            Return rst
        End Function

        Private Shared Function TypeAdo(ByVal nom As String) As DataTypeEnum
            nom = nom.ToUpperInvariant()
            If nom.Contains("CHAR") OrElse nom.Contains("TEXT") Then Return DataTypeEnum.adVarWChar
            If nom = "SMALLINT" Then Return DataTypeEnum.adSmallInt
            If nom.Contains("INT") Then Return DataTypeEnum.adInteger
            If nom = "SINGLE" Then Return DataTypeEnum.adSingle
            If nom.Contains("DOUBLE") OrElse nom.Contains("REAL") OrElse nom.Contains("FLOAT") Then Return DataTypeEnum.adDouble
            If nom.Contains("DECIMAL") Then Return DataTypeEnum.adDecimal
            If nom.Contains("DATE") Then Return DataTypeEnum.adDate
            Return DataTypeEnum.adVariant
        End Function
    End Class

    Public Class Recordset
        Public ReadOnly Fields As New List(Of Field)

        ''' <summary>
        ''' Does nothing, unlike ADODB, where Close releases the open Recordset.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class Field
        Public ReadOnly Name As String
        Public ReadOnly Type As DataTypeEnum

        Public Sub New(ByVal name As String, ByVal type As DataTypeEnum)
            Me.Name = name
            Me.Type = type
        End Sub
    End Class
End Namespace
