' Wraps one SQLite database file behind a single long-lived connection that the constructor opens,
' creates tables on first and then indexes, and then hands to a step that adds missing columns.
' Every query in the class goes through three generic helpers, ExecuteNonQuery, ExecuteQuery and
' ExecuteScalar. These bind a dictionary of named parameters and rethrow any failure as a new
' exception carrying a localized message. The typed methods for ebene, text, changelog, kunde,
' datei and berechtigung build parameterized SQL and map Nothing to DBNull. Inserts read the new
' id back with last_insert_rowid on that same shared connection. CloseConnection ends use of the
' connection.
Imports System.Data.SQLite
Imports IxmeTo

Partial Public Class Class_sqli
    ''' <summary>
    ''' Built once in the constructor. Version=3 selects the SQLite 3 file format, and the path is
    ''' inserted verbatim.
    ''' </summary>
    Private connectionString As String
    ''' <summary>
    ''' One connection shared by every command in the class. It is opened in InitializeDatabase and
    ''' stays open until CloseConnection, so callers must not use the object after closing it.
    ''' </summary>
    Private connection As SQLiteConnection
    ''' <summary>
    ''' Written only by setActualKey and read only by GetSchlüssel; nothing else in this file uses
    ''' it.
    ''' </summary>
    Dim key As String
    Public Sub New(databasePath As String)
        ' If the file at databasePath does not exist, SQLite creates it when the connection opens.
        connectionString = $"Data Source={databasePath};Version=3;"
        ' Must run first, because it opens the connection and creates the tables before the column
        ' step below runs; if it throws, the constructor throws and no object is returned.
        InitializeDatabase()
        ' Add missing columns to existing tables
        AddMissingLastChangeColumns()

    End Sub
    ''' <summary>
    ''' Although the parameter is ByRef, the caller's variable is only read, never reassigned.
    ''' </summary>
    Sub setActualKey(ByRef newKey As String)
        key = newKey
    End Sub
    Function GetSchlüssel() As String
        Return key
    End Function

#Region "Database Initialization"

    ''' <summary>
    ''' Tables must exist before their indexes. If either step fails, the connection is closed
    ''' and the constructor throws.
    ''' </summary>
    Private Sub InitializeDatabase()
        ' Opening, table creation and index creation share one Try, so a failure in any of them
        ' lands in the same handler.
        Try
            connection = New SQLiteConnection(connectionString)
            connection.Open()
            CreateTables()
            CreateIndexes()
        Catch ex As Exception
            ' The connection is disposed so a failed start does not leave the database file open.
            ' The field keeps pointing at the disposed object.
            If connection IsNot Nothing Then connection.Dispose()
            ' The original error survives only as text inside the localized message; the German
            ' string is the fallback when no translation is found.
            Throw New Exception(String.Format(LanguageManager.Instance.GetText("Class_sqli.Exception.InitError", "Fehler beim Initialisieren der Datenbank: {0}"), ex.Message))
        End Try
    End Sub

    Private Sub CreateTables()
        ' IF NOT EXISTS makes every statement safe to rerun on an existing file. Tables that
        ' already exist keep their current columns, even when the definitions here list more.
        Dim createTableQueries As String() = {
            "CREATE TABLE IF NOT EXISTS berechtigung (berechtigung_id INTEGER PRIMARY KEY AUTOINCREMENT, ebene_id INTEGER, BerechtigungErforderlich TEXT, BerechtigungTechnikerErforderlich TEXT, lastchange_berechtigung DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS berechtigung_kunden (berechtigung_id INTEGER NOT NULL, kunde_id INTEGER NOT NULL, lastchange_berechtigung_kunden DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (berechtigung_id, kunde_id))",
            "CREATE TABLE IF NOT EXISTS changelog (changelog_id INTEGER PRIMARY KEY AUTOINCREMENT, datetime DATETIME DEFAULT CURRENT_TIMESTAMP, licens_id INTEGER, json TEXT, lastchange_changelog DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS datei (datei_id INTEGER PRIMARY KEY AUTOINCREMENT, dateiname TEXT, dateiart TEXT, size REAL, format TEXT, lastchange_datei DATETIME DEFAULT CURRENT_TIMESTAMP, zeichnungsnummer TEXT, dateivorhanden DATETIME)",
            "CREATE TABLE IF NOT EXISTS ebene (ebene_id INTEGER PRIMARY KEY AUTOINCREMENT, internebezeichnung TEXT, icon_id INTEGER, x INTEGER, y INTEGER, alpha INTEGER, r INTEGER, g INTEGER, b INTEGER, ebene_alpha INTEGER, ebene_r INTEGER, ebene_g INTEGER, ebene_b INTEGER, lastchange_ebene DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS hinweis (hinweis_id INTEGER PRIMARY KEY AUTOINCREMENT, gueltig_ab DATETIME, text_de TEXT, text_gb TEXT)",
            "CREATE TABLE IF NOT EXISTS hinweis_ok (hinweis_ok_id INTEGER PRIMARY KEY AUTOINCREMENT, hinweis_id INTEGER, license_id INTEGER, datetime DATETIME, lastchange_hinweis_ok DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS icon (icon_id INTEGER PRIMARY KEY AUTOINCREMENT, dateiname TEXT, dateiart TEXT, size INTEGER, dateivorhanden DATETIME)",
            "CREATE TABLE IF NOT EXISTS kunde (kunde_id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT, kundennummer TEXT UNIQUE, lastchange_kunde DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS licens (licens_id INTEGER PRIMARY KEY AUTOINCREMENT, kunde_id INTEGER, serialnumber TEXT UNIQUE, admin TEXT, techniker TEXT, ausgabename TEXT, email TEXT, lastchange_licens DATETIME DEFAULT CURRENT_TIMESTAMP, date_lastseen DATETIME)",
            "CREATE TABLE IF NOT EXISTS selects (selects_id INTEGER PRIMARY KEY AUTOINCREMENT, x INTEGER, y INTEGER, alpha INTEGER, r INTEGER, g INTEGER, b INTEGER, icon_id INTEGER, ebene_alpha INTEGER, ebene_r INTEGER, ebene_g INTEGER, ebene_b INTEGER, lastchange_selects DATETIME DEFAULT CURRENT_TIMESTAMP, internebezeichnung TEXT)",
            "CREATE TABLE IF NOT EXISTS selects_content (selects_content_id INTEGER PRIMARY KEY AUTOINCREMENT, selects_id INTEGER, name TEXT, lastchange_selects_content DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS text (text_id INTEGER PRIMARY KEY AUTOINCREMENT, inhalt TEXT, format TEXT, art TEXT, sprache TEXT, ref_id INTEGER)",
            "CREATE TABLE IF NOT EXISTS zentraltext (zentraltext_id INTEGER PRIMARY KEY AUTOINCREMENT, sprache TEXT NOT NULL, inhalt TEXT, format TEXT, lastchange_zentraltext DATETIME DEFAULT CURRENT_TIMESTAMP)",
            "CREATE TABLE IF NOT EXISTS zuordnung_datei_ebene (datei_id INTEGER NOT NULL, ebene_id INTEGER NOT NULL, lastchange_zuordnung_datei_ebene DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (datei_id, ebene_id))",
            "CREATE TABLE IF NOT EXISTS zuordnung_datei_selects_content (selects_content_id INTEGER NOT NULL, datei_id INTEGER NOT NULL, lastchange_zuordnung_datei_selects_content DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (selects_content_id, datei_id))",
            "CREATE TABLE IF NOT EXISTS zuordnung_ebene_ebene (ebene_id INTEGER NOT NULL, ref_ebene_id INTEGER NOT NULL, lastchange_zuordnung_ebene_ebene DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (ebene_id, ref_ebene_id))",
            "CREATE TABLE IF NOT EXISTS zuordnung_selects_ebene (selects_id INTEGER NOT NULL, ref_ebene_id INTEGER NOT NULL, lastchange_zuordnung_selects_ebene DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (selects_id, ref_ebene_id))",
            "CREATE TABLE IF NOT EXISTS zuordnung_zentraltext (zentraltext_id INTEGER NOT NULL, ebene_id INTEGER NOT NULL, lastchange_zuordnung_zentraltext DATETIME DEFAULT CURRENT_TIMESTAMP, PRIMARY KEY (zentraltext_id, ebene_id))"
        }

        ' Statements run in array order. The first failure stops the loop and propagates up to
        ' InitializeDatabase.
        For Each query In createTableQueries
            ExecuteNonQuery(query)
        Next
    End Sub

    ''' <summary>
    ''' Must run after CreateTables, because creating an index on a table that does not exist yet
    ''' fails.
    ''' </summary>
    Private Sub CreateIndexes()
        Dim createIndexes As String() = {
            "CREATE INDEX IF NOT EXISTS idx_berechtigung_ebene_id ON berechtigung(ebene_id)",
            "CREATE INDEX IF NOT EXISTS idx_changelog_datetime ON changelog(datetime)",
            "CREATE INDEX IF NOT EXISTS idx_changelog_licens_id ON changelog(licens_id)",
            "CREATE INDEX IF NOT EXISTS idx_ebene_icon_id ON ebene(icon_id)",
            "CREATE INDEX IF NOT EXISTS idx_ebene_lastchange ON ebene(lastchange_ebene)",
            "CREATE INDEX IF NOT EXISTS idx_hinweis_ok_hinweis_id ON hinweis_ok(hinweis_id)",
            "CREATE INDEX IF NOT EXISTS idx_hinweis_ok_license_id ON hinweis_ok(license_id)",
            "CREATE INDEX IF NOT EXISTS idx_licens_kunde_id ON licens(kunde_id)",
            "CREATE INDEX IF NOT EXISTS idx_licens_serialnumber ON licens(serialnumber)",
            "CREATE INDEX IF NOT EXISTS idx_licens_lastseen ON licens(date_lastseen)",
            "CREATE INDEX IF NOT EXISTS idx_selects_icon_id ON selects(icon_id)",
            "CREATE INDEX IF NOT EXISTS idx_selects_content_selects_id ON selects_content(selects_id)",
            "CREATE INDEX IF NOT EXISTS idx_selects_content_name ON selects_content(name)",
            "CREATE INDEX IF NOT EXISTS idx_text_ref_id ON text(ref_id)",
            "CREATE INDEX IF NOT EXISTS idx_text_art ON text(art)",
            "CREATE INDEX IF NOT EXISTS idx_text_art_ref_id ON text(art, ref_id)",
            "CREATE INDEX IF NOT EXISTS idx_text_sprache ON text(sprache)",
            "CREATE INDEX IF NOT EXISTS idx_datei_art_format ON datei(dateiart, format)",
            "CREATE INDEX IF NOT EXISTS idx_ebene_position ON ebene(x, y)"
}

        ' IF NOT EXISTS lets every startup rerun this list without errors; a new index added to
        ' the array is created on the next start.
        For Each indexQuery In createIndexes
            ExecuteNonQuery(indexQuery)
        Next
    End Sub


#End Region

#Region "Generic SQL Functions"

    ''' <summary>
    ''' Returns the affected row count reported by SQLite, which the Update methods compare with
    ''' zero to decide success.
    ''' </summary>
    Public Function ExecuteNonQuery(sql As String, Optional parameters As Dictionary(Of String, Object) = Nothing) As Integer
        Try
            Using command = New SQLiteCommand(sql, connection)
                ' With Nothing, the SQL runs unbound. Otherwise each key must match a placeholder
                ' in the SQL, including its leading @, for the value to reach it.
                If parameters IsNot Nothing Then
                    For Each param In parameters
                        command.Parameters.AddWithValue(param.Key, param.Value)
                    Next
                End If
                Return command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Every failure, from syntax errors to constraint violations such as a duplicate key,
            ' arrives here and is rethrown as a plain Exception with a localized message.
            Throw New Exception(String.Format(LanguageManager.Instance.GetText("Class_sqli.Exception.CommandError", "Fehler beim Ausführen des SQL-Kommandos: {0}"), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Loads the whole result set into memory. Column names in the returned DataTable come from the
    ''' SELECT, so SELECT * exposes every column the table currently has.
    ''' </summary>
    Public Function ExecuteQuery(sql As String, Optional parameters As Dictionary(Of String, Object) = Nothing) As DataTable
        Try
            Dim dataTable As New DataTable()
            Using command = New SQLiteCommand(sql, connection)
                If parameters IsNot Nothing Then
                    For Each param In parameters
                        command.Parameters.AddWithValue(param.Key, param.Value)
                    Next
                End If
                Using adapter = New SQLiteDataAdapter(command)
                    ' Fill opens and closes the connection only when it is not already open; here
                    ' it is open, so it stays open afterwards.
                    adapter.Fill(dataTable)
                End Using
            End Using
            Return dataTable
        Catch ex As Exception
            Throw New Exception(String.Format(LanguageManager.Instance.GetText("Class_sqli.Exception.QueryError", "Fehler beim Abfragen der Daten: {0}"), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Public Function ExecuteScalar(sql As String, Optional parameters As Dictionary(Of String, Object) = Nothing) As Object
        Try
            Using command = New SQLiteCommand(sql, connection)
                If parameters IsNot Nothing Then
                    For Each param In parameters
                        command.Parameters.AddWithValue(param.Key, param.Value)
                    Next
                End If
                Return command.ExecuteScalar()
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format(LanguageManager.Instance.GetText("Class_sqli.Exception.ScalarError", "Fehler beim Abfragen des Wertes: {0}"), ex.Message))
        End Try
    End Function
#End Region

#Region "CRUD Operations for Main Tables"

    ' Ebene operations
    Public Function InsertEbene(internebezeichnung As String, icon_id As Integer?, x As Integer?, y As Integer?, alpha As Integer?, r As Integer?, g As Integer?, b As Integer?, lastchange As DateTime) As Long
        ' All values are bound as parameters, so quotes inside internebezeichnung cannot change
        ' the statement.
        Dim sql = "INSERT INTO ebene (internebezeichnung, icon_id, x, y, alpha, r, g, b, lastchange_ebene) VALUES (@internebezeichnung, @icon_id, @x, @y, @alpha, @r, @g, @b, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@internebezeichnung", If(internebezeichnung Is Nothing, DBNull.Value, internebezeichnung)},
        {"@icon_id", If(icon_id Is Nothing, DBNull.Value, icon_id)},
        {"@x", If(x Is Nothing, DBNull.Value, x)},
        {"@y", If(y Is Nothing, DBNull.Value, y)},
        {"@alpha", If(alpha Is Nothing, DBNull.Value, alpha)},
        {"@r", If(r Is Nothing, DBNull.Value, r)},
        {"@g", If(g Is Nothing, DBNull.Value, g)},
        {"@b", If(b Is Nothing, DBNull.Value, b)},
        {"@lastchange", lastchange}
    }
        ExecuteNonQuery(sql, parameters)
        ' last_insert_rowid reports the newest rowid on this connection. For example, if the
        ' table's last id was 41, the insert gets 42 and 42 is returned. This depends on no other
        ' insert running on the shared connection between the two calls.
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    Public Function UpdateEbene(ebene_id As Long, internebezeichnung As String, icon_id As Integer?, x As Integer?, y As Integer?, alpha As Integer?, r As Integer?, g As Integer?, b As Integer?, lastchange As DateTime) As Boolean
        Dim sql = "UPDATE ebene SET internebezeichnung = @internebezeichnung, icon_id = @icon_id, x = @x, y = @y, alpha = @alpha, r = @r, g = @g, b = @b, lastchange_ebene = @lastchange WHERE ebene_id = @ebene_id"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@ebene_id", ebene_id},
        {"@internebezeichnung", If(internebezeichnung Is Nothing, DBNull.Value, internebezeichnung)},
        {"@icon_id", If(icon_id Is Nothing, DBNull.Value, icon_id)},
        {"@x", If(x Is Nothing, DBNull.Value, x)},
        {"@y", If(y Is Nothing, DBNull.Value, y)},
        {"@alpha", If(alpha Is Nothing, DBNull.Value, alpha)},
        {"@r", If(r Is Nothing, DBNull.Value, r)},
        {"@g", If(g Is Nothing, DBNull.Value, g)},
        {"@b", If(b Is Nothing, DBNull.Value, b)},
        {"@lastchange", lastchange}
    }
        ' Returns False when no row has that ebene_id, because zero rows were changed; it does not
        ' throw in that case.
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    Public Function GetEbene(ebene_id As Long) As DataTable
        ' ebene_id is the primary key, so the result has zero or one row.
        Dim sql = "SELECT * FROM ebene WHERE ebene_id = @ebene_id"
        Dim parameters = New Dictionary(Of String, Object) From {{"@ebene_id", ebene_id}}
        Return ExecuteQuery(sql, parameters)
    End Function

    Public Function GetAllEbenen() As DataTable
        ' Ordering by the autoincrement id returns rows in insertion order.
        Return ExecuteQuery("SELECT * FROM ebene ORDER BY ebene_id", Nothing)
    End Function

    ' Text operations
    Public Function InsertText(inhalt As String, format As String, art As String, sprache As String, ref_id As Long?, lastchange As DateTime) As Long
        ' Like the other inserts, the id comes from a second statement on the same connection.
        Dim sql = "INSERT INTO text (inhalt, format, art, sprache, ref_id, lastchange_text) VALUES (@inhalt, @format, @art, @sprache, @ref_id, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@inhalt", If(inhalt Is Nothing, DBNull.Value, inhalt)},
        {"@format", If(format Is Nothing, DBNull.Value, format)},
        {"@art", If(art Is Nothing, DBNull.Value, art)},
        {"@sprache", If(sprache Is Nothing, DBNull.Value, sprache)},
        {"@ref_id", If(ref_id Is Nothing, DBNull.Value, ref_id)},
        {"@lastchange", lastchange}
    }
        ExecuteNonQuery(sql, parameters)
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    ' Get texts by type and reference
    Public Function GetTextByArtAndRef(art As String, ref_id As Long) As DataTable
        ' The filter on both columns can be served by the composite index idx_text_art_ref_id
        ' created in CreateIndexes.
        Dim sql = "SELECT * FROM text WHERE art = @art AND ref_id = @ref_id"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@art", art},
        {"@ref_id", ref_id}
    }
        Return ExecuteQuery(sql, parameters)
    End Function

    ' Changelog operations
    Public Function InsertChangelog(licens_id As Long?, json As String) As Long
        ' datetime and lastchange_changelog are not bound. They take their CURRENT_TIMESTAMP
        ' defaults, which SQLite records in UTC.
        Dim sql = "INSERT INTO changelog (licens_id, json) VALUES (@licens_id, @json)"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@licens_id", If(licens_id Is Nothing, DBNull.Value, licens_id)},
        {"@json", If(json Is Nothing, DBNull.Value, json)}
    }
        ExecuteNonQuery(sql, parameters)
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    Public Function GetChangelogByDate(fromDate As DateTime, toDate As DateTime) As DataTable
        ' BETWEEN includes both ends, so a row stamped exactly at toDate is returned. Results come
        ' newest first.
        Dim sql = "SELECT * FROM changelog WHERE datetime BETWEEN @fromDate AND @toDate ORDER BY datetime DESC"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@fromDate", fromDate},
        {"@toDate", toDate}
    }
        Return ExecuteQuery(sql, parameters)
    End Function

    ' Kunde operations
    Public Function InsertKunde(name As String, kundennummer As String, lastchange As DateTime) As Long
        ' kundennummer is UNIQUE, so inserting an existing number throws through ExecuteNonQuery.
        ' Several rows with a NULL number are still allowed, because SQLite does not treat NULLs
        ' as equal in UNIQUE constraints.
        Dim sql = "INSERT INTO kunde (name, kundennummer, lastchange_kunde) VALUES (@name, @kundennummer, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@name", If(name Is Nothing, DBNull.Value, name)},
        {"@kundennummer", If(kundennummer Is Nothing, DBNull.Value, kundennummer)},
        {"@lastchange", lastchange}
    }
        ExecuteNonQuery(sql, parameters)
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    Public Function GetKundeByNummer(kundennummer As String) As DataTable
        ' Because kundennummer is unique, at most one row comes back.
        Dim sql = "SELECT * FROM kunde WHERE kundennummer = @kundennummer"
        Dim parameters = New Dictionary(Of String, Object) From {{"@kundennummer", kundennummer}}
        Return ExecuteQuery(sql, parameters)
    End Function

    ' Datei operations
    Public Function InsertDatei(dateiname As String, dateiart As String, size As Double?, format As String, zeichnungsnummer As String, lastchange As DateTime) As Long
        ' dateivorhanden is not set here and stays NULL for new rows.
        Dim sql = "INSERT INTO datei (dateiname, dateiart, size, format, zeichnungsnummer, lastchange_datei) VALUES (@dateiname, @dateiart, @size, @format, @zeichnungsnummer, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
        {"@dateiname", If(dateiname Is Nothing, DBNull.Value, dateiname)},
        {"@dateiart", If(dateiart Is Nothing, DBNull.Value, dateiart)},
        {"@size", If(size Is Nothing, DBNull.Value, size)},
        {"@format", If(format Is Nothing, DBNull.Value, format)},
        {"@zeichnungsnummer", If(zeichnungsnummer Is Nothing, DBNull.Value, zeichnungsnummer)},
        {"@lastchange", lastchange}
    }
        ExecuteNonQuery(sql, parameters)
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    Public Function GetTableSizes() As DataTable
        ' Reads SQLite's catalog and skips internal tables whose names start with sqlite_, listing
        ' user tables alphabetically. Only names and a type label come back; no sizes are
        ' computed.
        Dim sql = "SELECT name as table_name, " &
                  "CASE WHEN sql LIKE '%CREATE TABLE%' THEN 'table' ELSE 'other' END as type " &
                  "FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' ORDER BY name"
        Return ExecuteQuery(sql, Nothing)
    End Function

    Public Function GetTextStatistics() As DataTable
        ' Groups text rows by art. For example, three rows whose inhalt lengths are 1024, 512 and
        ' 512 characters give count 3 and size_kb 2048/1024.0 = 2.00. SUM skips NULL inhalt, so a
        ' group whose inhalt values are all NULL gets a NULL size_kb.
        Dim sql = "SELECT art, COUNT(*) as count, " &
                  "ROUND(SUM(LENGTH(inhalt))/1024.0, 2) as size_kb " &
                  "FROM text GROUP BY art ORDER BY COUNT(*) DESC"
        Return ExecuteQuery(sql, Nothing)
    End Function

#End Region

#Region "Connection Management"

    Public Sub CloseConnection()
        Try
            ' The state check lets this be called more than once or after a failed start without
            ' error. Any exception raised while closing is ignored.
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Open Then
                connection.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

    'Berechtigung 
    Public Function InsertBerechtigung(ebene_id As Integer?, BerechtigungErforderlich As String, BerechtigungTechnikerErforderlich As String, lastchange As DateTime) As Long
        ' ebene_id is stored as given; the schema declares no foreign key, so an id without a
        ' matching ebene row is accepted.
        Dim sql = "INSERT INTO berechtigung (ebene_id, BerechtigungErforderlich, BerechtigungTechnikerErforderlich, lastchange_berechtigung) VALUES (@ebene_id, @BerechtigungErforderlich, @BerechtigungTechnikerErforderlich, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
            {"@ebene_id", If(ebene_id Is Nothing, DBNull.Value, ebene_id)},
            {"@BerechtigungErforderlich", If(BerechtigungErforderlich Is Nothing, DBNull.Value, BerechtigungErforderlich)},
            {"@BerechtigungTechnikerErforderlich", If(BerechtigungTechnikerErforderlich Is Nothing, DBNull.Value, BerechtigungTechnikerErforderlich)},
            {"@lastchange", lastchange}
        }
        ExecuteNonQuery(sql, parameters)
        Return CLng(ExecuteScalar("SELECT last_insert_rowid()"))
    End Function

    Public Function UpdateBerechtigung(berechtigung_id As Long, ebene_id As Integer?, BerechtigungErforderlich As String, BerechtigungTechnikerErforderlich As String, lastchange As DateTime) As Boolean
        ' As with UpdateEbene, an unknown berechtigung_id yields False rather than an exception.
        Dim sql = "UPDATE berechtigung SET ebene_id = @ebene_id, BerechtigungErforderlich = @BerechtigungErforderlich, BerechtigungTechnikerErforderlich = @BerechtigungTechnikerErforderlich, lastchange_berechtigung = @lastchange WHERE berechtigung_id = @berechtigung_id"
        Dim parameters = New Dictionary(Of String, Object) From {
            {"@berechtigung_id", berechtigung_id},
            {"@ebene_id", If(ebene_id Is Nothing, DBNull.Value, ebene_id)},
            {"@BerechtigungErforderlich", If(BerechtigungErforderlich Is Nothing, DBNull.Value, BerechtigungErforderlich)},
            {"@BerechtigungTechnikerErforderlich", If(BerechtigungTechnikerErforderlich Is Nothing, DBNull.Value, BerechtigungTechnikerErforderlich)},
            {"@lastchange", lastchange}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    'Berechtigung Kunden
    Public Function InsertBerechtigungKunden(berechtigung_id As Long, kunde_id As Long, lastchange As DateTime) As Boolean
        ' The pair berechtigung_id and kunde_id is the primary key, so linking the same pair twice
        ' fails the constraint.
        Dim sql = "INSERT INTO berechtigung_kunden (berechtigung_id, kunde_id, lastchange_berechtigung_kunden) VALUES (@berechtigung_id, @kunde_id, @lastchange)"
        Dim parameters = New Dictionary(Of String, Object) From {
            {"@berechtigung_id", berechtigung_id},
            {"@kunde_id", kunde_id},
            {"@lastchange", lastchange}
        }
        ' A duplicate pair therefore ends in the exception from ExecuteNonQuery rather than False;
        ' True means exactly one row was added.
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

End Class
