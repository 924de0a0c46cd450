' Helper routines for Access (Jet OLE DB) database files. Each routine takes the database file
' path and builds its own Jet 4.0 provider connection string. They create and compact a database,
' run update or select statements, read one value, list tables and stored queries, and export a
' query to CSV or to an SQL script. Failures are shown in a message box and reported as False or
' Nothing, but only for the exception types each Catch names. ExportSQL first calls SQLSchema,
' which through TraduitAdStr rebuilds the module fields CreaSQL, StrucSQL and StrTSQL for the
' table before any rows are written.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports ADODB
Imports ADOX
Imports ADODB.DataTypeEnum
Imports System.IO
Imports System.data
Module TData
    ''' <summary>
    ''' Shared by every RequeteQuery call; each call empties the rows of every table in it, so a
    ''' grid bound earlier to another table name is emptied too.
    ''' </summary>
    Dim ObjetDataSet As New DataSet
    Dim ObjetConnection As OleDbConnection
    Dim ObjetCommand As OleDbCommand
    Dim ObjetDataAdapter As OleDbDataAdapter
    Dim strConn As String
    Dim ObjetCB As OleDbCommandBuilder
    ''' <summary>
    ''' CREATE TABLE statement built by SQLSchema, written as the first line by ExportSQL.
    ''' </summary>
    Dim CreaSQL As String
    ''' <summary>
    ''' Parenthesised column list, e.g. "(Id, Nom)", placed after the table name in each INSERT.
    ''' </summary>
    Dim StrucSQL As String
    ''' <summary>
    ''' One code per column, set by TraduitAdStr: 1 for text to quote, 2 for dates, 0 for values
    ''' written bare; ExportSQL indexes it by reader column position.
    ''' </summary>
    Dim StrTSQL() As Integer

    Function CreateBaseAccess(ByVal Fichier As String) As Boolean
'Crée une base de données Access

    Dim cat As Catalog
    cat = New Catalog
    Try

        ' Catalog.Create takes a full provider connection string, not a bare path, so the path is
        ' wrapped here.
        Fichier = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier
        Call cat.Create(Fichier)
        CreateBaseAccess = True

    Catch eQ As System.Runtime.InteropServices.COMException
        ' Only COM errors are caught; any other exception reaches the caller.
        CreateBaseAccess = False

        MsgBox(eQ.Message)

    Finally
        cat = Nothing
    End Try
End Function

    Function RequeteNonQuery(ByVal Fichier As String, ByVal SQLString As String) As Boolean
'Executer des instructions SQL de mise à jour sur un objet Connexion

    Dim ObjetC As OleDbConnection = Nothing
    Try
        ObjetC = New OleDbConnection()
         Dim ObjetCommand As OleDbCommand

        ObjetC.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False"

        ObjetC.Open()
        ObjetCommand = New OleDbCommand(SQLString)
        ObjetCommand.Connection = ObjetC

        ' The affected-row count is ignored; True means only that no OleDbException was raised.
        ObjetCommand.ExecuteNonQuery()
        'Libere la Mémoire
        ObjetCommand.Dispose()
        ObjetC.Close()
        RequeteNonQuery = True
    Catch eQ As OleDbException
        MsgBox(eQ.Message)
        RequeteNonQuery = False
    Finally
        ' Also runs after the Close above; closing an already closed OleDbConnection does nothing,
        ' and this closes the connection when execution failed.
        ObjetC.Close()
    End Try
End Function

    Function CompactDB(ByVal Fichier As String, ByVal DossierTemp As String) As Boolean
        'Compacte une base de données

    ' création d'un objet Jet Engine
    Dim obj As Object = Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"))
    If Not IO.File.Exists(Fichier) Then
        MsgBox("Ce Fichier n'existe-pas")
        CompactDB = False

        Exit Function
    End If
    Dim ldbfic As String
    ' Jet keeps a lock file with the extension .ldb beside an open database; the last three
    ' characters are replaced, e.g. "C:\Data\base.mdb" gives "C:\Data\base.ldb", so the path must
    ' end in a three-letter extension.
    ldbfic = Mid(Fichier, 1, Len(Fichier) - 3) & "ldb"
    If IO.File.Exists(ldbfic) Then
        MsgBox("La Base est en cours d'utilisation")
        CompactDB = False

        Exit Function
    End If
    Try
        'La nouvelle base.
        Dim arg(1) As Object
        arg(0) = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Jet OLEDB:Engine Type=5"
        ' DossierTemp is joined to the file name with no separator, so it must end with one, e.g.
        ' "C:\Temp\" gives "C:\Temp\~tempdb.mdb".
        arg(1) = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DossierTemp & "~tempdb.mdb;Jet OLEDB:Engine Type=5"

        ' Execute COMPACTDATABASE.
        obj.[GetType]().InvokeMember("CompactDatabase", System.Reflection.BindingFlags.InvokeMethod, Nothing, obj, arg)


        ' CompactDatabase writes a compacted copy and leaves the source unchanged, so the original
        ' is replaced by deleting it and moving the copy to its path.
        System.IO.File.Delete(Fichier)
        System.IO.File.Move(DossierTemp & "~tempdb.mdb", Fichier)

        System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        obj = Nothing
        CompactDB = True

        Exit Function
    Catch ex As Exception
        MsgBox(ex.Message)
        CompactDB = False
        Exit Function
    End Try
End Function

    Function ExportCSv(ByVal Fichier As String, ByVal MaReq As String, ByVal FichierCSV As String) As Boolean
'Créer un fichier Csv à partir d'un fichier Access

    Dim ValeurData As String = Nothing
    Dim conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False")
    ' Opening a StreamWriter on a path creates or overwrites the file before the query runs, so a
    ' failed query leaves an empty file.
    Dim objStreamWriter As New StreamWriter(FichierCSV)

    Try
        Dim cmd As OleDbCommand = conn.CreateCommand()
        cmd.CommandText = MaReq
        conn.Open()
        Dim dta As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Dim NombreChamp As Integer = dta.FieldCount
        Dim iCou As Integer
        While (dta.Read())
            For iCou = 0 To NombreChamp - 1
                ' Every value is followed by a semicolon, the last one included, and nothing is
                ' quoted or escaped: a row (1, "a;b") becomes "1;a;b;".
                ValeurData &= dta.GetValue(iCou) & ";"
            Next
            objStreamWriter.WriteLine(ValeurData)
            ValeurData = ""
            objStreamWriter.Flush()
        End While
        ExportCSv = True
    Catch ex As OleDbException
        MsgBox(ex.Message)
        ExportCSv = False
    Finally
        conn.Close()
        objStreamWriter.Close()
    End Try
End Function

    Function ExportSQL(ByVal Fichier As String, ByVal MaReq As String, ByVal FichierSQL As String, ByVal NomTable As String) As Boolean
        'Créer un fichier SQL à partir d'un fichier Access
    Dim objStreamWriter As New StreamWriter(FichierSQL)
    ExportSQL = False
    Dim NombreChamp As Integer
    Dim ValeurData As String = Nothing
    Dim INSstr As String
    ' On failure the file is closed empty and the function returns False.
    If SQLSchema(Fichier, NomTable) Is Nothing Then
        objStreamWriter.Close()
        Exit Function
    End If
    objStreamWriter.WriteLine(CreaSQL)
    Dim conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False")

    Try
        Dim cmd As OleDbCommand = conn.CreateCommand()
        cmd.CommandText = MaReq
        conn.Open()
        ' MaReq must return NomTable's columns in SELECT * order, because StrucSQL names them and
        ' StrTSQL is indexed by reader position; a column past StrTSQL's end raises
        ' IndexOutOfRangeException, which this Catch does not handle.
        Dim dta As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        NombreChamp = dta.FieldCount
        While (dta.Read())
            INSstr = "INSERT INTO " & NomTable & " " & StrucSQL & " VALUES ("
            For iCou As Integer = 0 To NombreChamp - 1
                ' A NULL value is written as NULL, without quotes.
                Dim CodeSQL As Integer = If(IsDBNull(dta.GetValue(iCou)), -1, StrTSQL(iCou))
                ' A text value O'Brien (code 1) becomes 'O''Brien'; a date (code 2) gets '# before
                ' and #' after; code 0 values go in bare.
                Select Case CodeSQL
                    Case 1
                        INSstr &= "'"
                    Case 2
                        INSstr &= "'#"
                End Select
                If CodeSQL = 1 Then
                    INSstr &= Replace(dta.GetValue(iCou).ToString, "'", "''")
                ElseIf CodeSQL = -1 Then
                    INSstr &= "NULL"
                Else
                    INSstr &= dta.GetValue(iCou)
                End If
                Select Case CodeSQL
                    Case 1
                        INSstr &= "'"
                    Case 2
                        INSstr &= "#'"
                End Select
                ' After the last column the list is closed, e.g. "INSERT INTO T (Id, Nom) VALUES
                ' (1, 'a')".
                If iCou = NombreChamp - 1 Then
                    INSstr &= ")"
                Else
                    INSstr &= ", "
                End If
            Next
            objStreamWriter.WriteLine(INSstr)
            INSstr = ""
            objStreamWriter.Flush()
        End While
        ExportSQL = True
    Catch ex As OleDbException
        MsgBox(ex.Message)
        ExportSQL = False
    Finally
        conn.Close()
        objStreamWriter.Close()
    End Try
End Function

    ''' <summary>
    ''' Appends to the collections without clearing them; NomsRequetes and TamponRequete stay
    ''' index-aligned, name and text of each stored query. NombreEnr needs at least two slots.
    ''' </summary>
    Function ListerTablesReq(ByVal Fichier As String, ByVal NomsTables As Collection, ByVal NomsRequetes As Collection, ByVal TamponRequete As Collection, ByVal NombreEnr() As Integer)
        'Liste les Objet d'une Base de données
    Dim i As Integer
    Dim conn As OleDb.OleDbConnection = Nothing
    Dim TableSh As DataTable = Nothing
    Dim RequeteSh As DataTable = Nothing
    conn = Nothing

    Try

            conn = New OleDbConnection()
            conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False"

            conn.Open()

            ' The fourth restriction is the table type, so only entries of type TABLE are listed,
            ' not views or system tables.
            TableSh = conn.GetOleDbSchemaTable( _
                OleDb.OleDbSchemaGuid.Tables, _
                New [Object]() {Nothing, Nothing, Nothing, "TABLE"})

            RequeteSh = conn.GetOleDbSchemaTable( _
                OleDb.OleDbSchemaGuid.Procedures, _
                New [Object]() {Nothing, Nothing, Nothing, Nothing})
            ' Stores the last index, not the count: three stored queries give 2, none gives -1.
            NombreEnr(1) = RequeteSh.Rows.Count() - 1
            For i = 0 To RequeteSh.Rows.Count() - 1
                ' In the OLE DB Procedures rowset, column 2 is the procedure name and column 4 its
                ' definition, the saved query's SQL text.
                TamponRequete.Add(CStr(RequeteSh.Rows(i).ItemArray(4)))
                NomsRequetes.Add(CStr(RequeteSh.Rows(i).ItemArray(2)))
            Next
            NombreEnr(0) = TableSh.Rows.Count() - 1
            For i = 0 To TableSh.Rows.Count() - 1
                NomsTables.Add(CStr(TableSh.Rows(i).ItemArray(2)))
            Next
        Catch eQ As OleDbException
            ' The function has no return type and returns Nothing in every case, so a failure
            ' shows only in the message.
            MsgBox(eQ.Message)

        Finally
            If Not TableSh Is Nothing Then TableSh.Dispose()
            If Not RequeteSh Is Nothing Then RequeteSh.Dispose()

            If Not conn Is Nothing Then conn.Close()

        End Try
End Function

    ''' <summary>
    ''' Returns True, or Nothing when an error is shown; its results are the module fields CreaSQL,
    ''' StrucSQL and StrTSQL.
    ''' </summary>
    Function SQLSchema(ByVal Fichier As String, ByVal Table As String) As Object
'Créer la requete de création de la table
    Dim conn As ADODB.Connection = Nothing
    Dim rst As Recordset
    Dim SQLS As String
    Dim StrTyp As ADODB.DataTypeEnum = 0
    ' TOP 1 is enough because only the field descriptions are read, not their values.
    SQLS = "SELECT TOP 1 * FROM " & Table
    Dim i As Integer
    ' Reset before the Try, so after a failure these fields hold a partial statement.
    CreaSQL = "CREATE TABLE " & Table & " ("
    StrucSQL = "("

    Try
        conn = New ADODB.Connection()
        conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False"
        conn.Open()

        rst = conn.Execute(SQLS)
        ' Sized before TraduitAdStr runs, because it writes StrTSQL(i) for each field.
        ReDim StrTSQL(rst.Fields.Count - 1)
        For i = 0 To rst.Fields.Count - 1
            StrucSQL = StrucSQL & rst.Fields(i).Name
            ' Fields Id (adInteger) and Nom (adVarWChar) give "CREATE TABLE T (Id INTEGER, Nom
            ' VARCHAR)", StrucSQL "(Id, Nom)" and StrTSQL {0, 1}.
            CreaSQL = CreaSQL & rst.Fields(i).Name & " " & TraduitAdStr(rst.Fields(i).Type, i)
            If i = rst.Fields.Count - 1 Then
                CreaSQL = CreaSQL & ")"
                StrucSQL = StrucSQL & ")"
            Else
                CreaSQL = CreaSQL & ", "
                StrucSQL = StrucSQL & ", "
            End If
        Next
        rst.Close()
        SQLSchema = True

    Catch exp As Exception
        MsgBox(exp.Message)
    Finally
        ' Closes only an open connection, because ADO raises an error when Close is called on a
        ' closed one.
        If Not conn Is Nothing AndAlso conn.State <> ADODB.ObjectStateEnum.adStateClosed Then conn.Close()
    End Try
End Function

    Function TraduitAdStr(ByVal Value As ADODB.DataTypeEnum, ByVal Index As Integer) As String
'Traduit le Type de donnée Binaire en Types classiques
    StrTSQL(Index) = 0
    Select Case Value
        Case adArray
            TraduitAdStr = "ARRAY"
        ' VB cases do not fall through: an empty Case ends the Select with no name, so adBigInt is
        ' not mapped to INTEGER and ends as its numeric text.
        Case adBigInt
        Case adInteger
            TraduitAdStr = "INTEGER"
        Case adDecimal
            TraduitAdStr = "DECIMAL"
        Case adDouble
            TraduitAdStr = "DOUBLE"
        Case adVariant
            TraduitAdStr = "VARIANT"
        Case adSingle
            TraduitAdStr = "SINGLE"
        Case adSmallInt
            TraduitAdStr = "SMALLINT"
        Case adVarWChar
            TraduitAdStr = "VARCHAR"
            StrTSQL(Index) = 1
        Case adTinyInt
        Case adNumeric
        Case adDate
            ' Code 2 makes ExportSQL write the value between '# and #'.
            TraduitAdStr = "DATETIME"
            StrTSQL(Index) = 2
        Case adCurrency
            TraduitAdStr = "CURRENCY"
        Case adBinary
        Case adBoolean
            TraduitAdStr = "BIT"
        Case adBSTR
            TraduitAdStr = "VARCHAR"
            StrTSQL(Index) = 1
        Case adChapter
        Case adChar
            TraduitAdStr = "CHAR"
            StrTSQL(Index) = 1
        Case adDBDate
        Case adDBTime
        Case adDBTimeStamp
        Case adEmpty
        Case adError
        Case adFileTime
        Case adGUID
        Case adIDispatch
        Case adIUnknown
        Case adLongVarBinary
        Case adLongVarChar
            TraduitAdStr = "MEMO"
            StrTSQL(Index) = 1
        Case adLongVarWChar
            TraduitAdStr = "MEMO"
            StrTSQL(Index) = 1
        Case adPropVariant
        Case adUnsignedBigInt
        Case adUnsignedInt
        Case adUnsignedSmallInt
        Case adUnsignedTinyInt
        Case adUserDefined
        Case adVarBinary
        Case adVarChar
            TraduitAdStr = "VARCHAR"
            StrTSQL(Index) = 1
        Case adVarNumeric
        Case adWChar
            TraduitAdStr = "CHAR"
            StrTSQL(Index) = 1
    End Select
    ' Types without a name fall back to the enum's numeric value as text, e.g. adGUID gives
    ' "72".
    If TraduitAdStr Is Nothing Then TraduitAdStr = Value
End Function


    Function ReadData(ByVal Fichier As String, ByVal queryString As String)
        'Lit une donnée sur Access par une requête
    Dim ConnexionLecture As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichier & ";Persist Security Info=False")
    Dim sValue As String
    Try

        Dim CommandeLecture As New OleDbCommand(queryString, ConnexionLecture)

        sValue = Nothing
        ' Open the connection and execute the reader.
        ConnexionLecture.Open()

        ' Reads every row but keeps only the first column of the last one: rows 5 and 7 give "7",
        ' and no rows give Nothing.
        Dim ObjetDataReader As OleDbDataReader = CommandeLecture.ExecuteReader()

        Do While ObjetDataReader.Read
            ' The parameter is zero-based.
            sValue = ObjetDataReader(0).ToString

        Loop

        ObjetDataReader.Close()
        Return sValue

    Catch ex As System.Exception
        ' Any exception is shown, and the function, declared without a return type, then returns
        ' Nothing.
        MessageBox.Show(ex.Message)

    Finally
        ' Dispose also closes the connection, whether or not the reader succeeded.
        If Not ConnexionLecture Is Nothing Then _
        ConnexionLecture.Dispose()
    End Try
End Function

    Function RequeteQuery(ByVal Fichier As String, ByVal NomTable As String, ByVal SQLString As String, ByVal DataGr As DataGrid)
        'Executer des instructions SQL de Selection sur un objet Connexion
    Try
        strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & Fichier & ";"

        ' Stored in the module field, so each call replaces the previous call's connection.
        ObjetConnection = New OleDbConnection()
        ObjetConnection.ConnectionString = strConn

        ObjetConnection.Open()

        ObjetCommand = New OleDbCommand(SQLString)
        ObjetDataAdapter = New OleDbDataAdapter(ObjetCommand)
        ObjetCommand.Connection = ObjetConnection
        ObjetCB = New OleDbCommandBuilder(ObjetDataAdapter)
        ' Fill appends to an existing table, so the DataSet is emptied first to keep only this
        ' query's rows.
        ObjetDataSet.Clear()
        ObjetDataAdapter.Fill(ObjetDataSet, NomTable)
        'lier un DataGrid et la DataGrid est rempli
        DataGr.SetDataBinding(ObjetDataSet, NomTable)

    Catch eQ As OleDbException
        ' Only OleDbException is caught; other errors reach the caller after the Finally runs.
        MsgBox(eQ.Message)

    Finally
        'Libere la Mémoire
        ObjetDataSet.Dispose()
        ObjetConnection.Close()
    End Try
End Function
End Module
