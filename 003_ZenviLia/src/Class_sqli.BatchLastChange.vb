Imports System.Data.SQLite
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
#If NETFRAMEWORK Then
Imports System.Web
#End If
Partial Public Class Class_sqli

    ''' <summary>
    ''' Fügt mehrere Ebene-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertEbeneBatch(ebeneRecords As List(Of Object)) As Boolean
        ' The outer Try catches failures outside the inner block, such as BeginTransaction
        ' throwing on the shared connection or Rollback itself failing; in both cases the caller
        ' just gets False.
        Try
            ' A null or empty list counts as success and opens no transaction, so callers can pass
            ' whatever the sync produced without checking it first.
            If ebeneRecords Is Nothing OrElse ebeneRecords.Count = 0 Then
                Return True ' Nichts zu tun
            End If

            ' All rows share one transaction: either the whole batch is committed, or after the
            ' first failing row none of it is kept.
            Using trans = connection.BeginTransaction()
                Try
                    ' INSERT OR REPLACE makes this an upsert: a row that conflicts with an
                    ' existing key replaces it, and a key repeated within the list keeps the last
                    ' record's values. lastchange_ebene always comes from datetime('now') (UTC),
                    ' not from the record, and GetLastChangeForTable reads it back later.
                    Dim query As String = "INSERT OR REPLACE INTO ebene (ebene_id, internebezeichnung, icon_id, x, y, alpha, r, g, b, ebene_alpha, ebene_r, ebene_g, ebene_b, lastchange_ebene) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        ' The ? placeholders are filled by position, so these Add calls must stay
                        ' in the same order as the column list; the names only serve to look
                        ' parameters up inside the loop.
                        command.Parameters.Add("@ebene_id", DbType.Int32)
                        command.Parameters.Add("@internebezeichnung", DbType.String)
                        command.Parameters.Add("@icon_id", DbType.Int32)
                        command.Parameters.Add("@x", DbType.Int32)
                        command.Parameters.Add("@y", DbType.Int32)
                        command.Parameters.Add("@alpha", DbType.Int32)
                        command.Parameters.Add("@r", DbType.Int32)
                        command.Parameters.Add("@g", DbType.Int32)
                        command.Parameters.Add("@b", DbType.Int32)
                        command.Parameters.Add("@ebene_alpha", DbType.Int32)
                        command.Parameters.Add("@ebene_r", DbType.Int32)
                        command.Parameters.Add("@ebene_g", DbType.Int32)
                        command.Parameters.Add("@ebene_b", DbType.Int32)
                        ' Preparing once lets each record reuse the compiled statement; only the
                        ' bound values change per iteration.
                        command.Prepare()

                        ' Records are accessed late-bound, so any object with matching member
                        ' names works; a missing member throws at runtime and the whole batch is
                        ' rolled back.
                        For Each record As Object In ebeneRecords
                            command.Parameters("@ebene_id").Value = record.ebene_id
                            ' The two-argument If turns a Nothing member into DBNull so the column
                            ' becomes NULL; a boxed 0 is not Nothing and is stored as 0. ebene_id
                            ' above has no such fallback.
                            command.Parameters("@internebezeichnung").Value = If(record.internebezeichnung, DBNull.Value)
                            command.Parameters("@icon_id").Value = If(record.icon_id, DBNull.Value)
                            command.Parameters("@x").Value = If(record.x, DBNull.Value)
                            command.Parameters("@y").Value = If(record.y, DBNull.Value)
                            command.Parameters("@alpha").Value = If(record.alpha, DBNull.Value)
                            command.Parameters("@r").Value = If(record.r, DBNull.Value)
                            command.Parameters("@g").Value = If(record.g, DBNull.Value)
                            command.Parameters("@b").Value = If(record.b, DBNull.Value)
                            command.Parameters("@ebene_alpha").Value = If(record.ebene_alpha, DBNull.Value)
                            command.Parameters("@ebene_r").Value = If(record.ebene_r, DBNull.Value)
                            command.Parameters("@ebene_g").Value = If(record.ebene_g, DBNull.Value)
                            command.Parameters("@ebene_b").Value = If(record.ebene_b, DBNull.Value)
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    ' Commit runs only after every record executed and the command has been
                    ' disposed.
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    ' Rollback discards every row already written in this batch, so a failure on
                    ' the third of ten records leaves the table as it was before the call.
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fügt mehrere Selects-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertSelectsBatch(selectsRecords As List(Of Object)) As Boolean
        Try
            If selectsRecords Is Nothing OrElse selectsRecords.Count = 0 Then
                Return True ' Nichts zu tun
            End If

            Using trans = connection.BeginTransaction()
                Try
                    ' Same upsert pattern as InsertEbeneBatch, but the selects column order
                    ' differs: icon_id follows the colour values and internebezeichnung comes
                    ' last.
                    Dim query As String = "INSERT OR REPLACE INTO selects (selects_id, x, y, alpha, r, g, b, icon_id, ebene_alpha, ebene_r, ebene_g, ebene_b, internebezeichnung, lastchange_selects) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        ' Keep these Add calls in the query's column order, since the ?
                        ' placeholders are filled by position.
                        command.Parameters.Add("@selects_id", DbType.Int32)
                        command.Parameters.Add("@x", DbType.Int32)
                        command.Parameters.Add("@y", DbType.Int32)
                        command.Parameters.Add("@alpha", DbType.Int32)
                        command.Parameters.Add("@r", DbType.Int32)
                        command.Parameters.Add("@g", DbType.Int32)
                        command.Parameters.Add("@b", DbType.Int32)
                        command.Parameters.Add("@icon_id", DbType.Int32)
                        command.Parameters.Add("@ebene_alpha", DbType.Int32)
                        command.Parameters.Add("@ebene_r", DbType.Int32)
                        command.Parameters.Add("@ebene_g", DbType.Int32)
                        command.Parameters.Add("@ebene_b", DbType.Int32)
                        command.Parameters.Add("@internebezeichnung", DbType.String)
                        command.Prepare()

                        For Each record As Object In selectsRecords
                            ' selects_id is assigned as it is, while each following member maps
                            ' Nothing to NULL.
                            command.Parameters("@selects_id").Value = record.selects_id
                            command.Parameters("@x").Value = If(record.x, DBNull.Value)
                            command.Parameters("@y").Value = If(record.y, DBNull.Value)
                            command.Parameters("@alpha").Value = If(record.alpha, DBNull.Value)
                            command.Parameters("@r").Value = If(record.r, DBNull.Value)
                            command.Parameters("@g").Value = If(record.g, DBNull.Value)
                            command.Parameters("@b").Value = If(record.b, DBNull.Value)
                            command.Parameters("@icon_id").Value = If(record.icon_id, DBNull.Value)
                            command.Parameters("@ebene_alpha").Value = If(record.ebene_alpha, DBNull.Value)
                            command.Parameters("@ebene_r").Value = If(record.ebene_r, DBNull.Value)
                            command.Parameters("@ebene_g").Value = If(record.ebene_g, DBNull.Value)
                            command.Parameters("@ebene_b").Value = If(record.ebene_b, DBNull.Value)
                            command.Parameters("@internebezeichnung").Value = If(record.internebezeichnung, DBNull.Value)
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fügt mehrere Zuordnung_ebene_ebene-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertZuordnungEbeneEbeneBatch(zuordnungRecords As List(Of Object)) As Boolean
        Try
            If zuordnungRecords Is Nothing OrElse zuordnungRecords.Count = 0 Then
                Return True
            End If

            Using trans = connection.BeginTransaction()
                Try
                    ' If the table has a unique key over the id pair, re-sending an existing pair
                    ' replaces the row and refreshes its timestamp instead of failing.
                    Dim query As String = "INSERT OR REPLACE INTO zuordnung_ebene_ebene (ebene_id, ref_ebene_id, lastchange_zuordnung_ebene_ebene) VALUES (?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        command.Parameters.Add("@ebene_id", DbType.Int32)
                        command.Parameters.Add("@ref_ebene_id", DbType.Int32)
                        command.Prepare()
                        For Each record As Object In zuordnungRecords
                            ' Neither id has a Nothing fallback, so both members must exist on
                            ' every record.
                            command.Parameters("@ebene_id").Value = record.ebene_id
                            command.Parameters("@ref_ebene_id").Value = record.ref_ebene_id
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fügt mehrere Zuordnung_datei_ebene-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertZuordnungDateiEbeneBatch(zuordnungRecords As List(Of Object)) As Boolean
        Try
            If zuordnungRecords Is Nothing OrElse zuordnungRecords.Count = 0 Then
                Return True
            End If

            Using trans = connection.BeginTransaction()
                Try
                    ' Same two-id pattern as the other link tables, here pairing datei_id with
                    ' ebene_id.
                    Dim query As String = "INSERT OR REPLACE INTO zuordnung_datei_ebene (datei_id, ebene_id, lastchange_zuordnung_datei_ebene) VALUES (?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        command.Parameters.Add("@datei_id", DbType.Int32)
                        command.Parameters.Add("@ebene_id", DbType.Int32)
                        command.Prepare()
                        For Each record As Object In zuordnungRecords
                            command.Parameters("@datei_id").Value = record.datei_id
                            command.Parameters("@ebene_id").Value = record.ebene_id
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fügt mehrere Zuordnung_selects_ebene-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertZuordnungSelectsEbeneBatch(zuordnungRecords As List(Of Object)) As Boolean
        Try
            If zuordnungRecords Is Nothing OrElse zuordnungRecords.Count = 0 Then
                Return True
            End If

            Using trans = connection.BeginTransaction()
                Try
                    ' Same two-id pattern, pairing selects_id with ref_ebene_id.
                    Dim query As String = "INSERT OR REPLACE INTO zuordnung_selects_ebene (selects_id, ref_ebene_id, lastchange_zuordnung_selects_ebene) VALUES (?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        command.Parameters.Add("@selects_id", DbType.Int32)
                        command.Parameters.Add("@ref_ebene_id", DbType.Int32)
                        command.Prepare()
                        For Each record As Object In zuordnungRecords
                            command.Parameters("@selects_id").Value = record.selects_id
                            command.Parameters("@ref_ebene_id").Value = record.ref_ebene_id
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fügt mehrere Berechtigung_kunden-Datensätze in einem Batch ein
    ''' </summary>
    Public Function InsertBerechtigungKundenBatch(zuordnungRecords As List(Of Object)) As Boolean
        Try
            If zuordnungRecords Is Nothing OrElse zuordnungRecords.Count = 0 Then
                Return True
            End If

            Using trans = connection.BeginTransaction()
                Try
                    ' Same pattern; the parameter keeps the name zuordnungRecords but must carry
                    ' berechtigung_id and kunde_id members.
                    Dim query As String = "INSERT OR REPLACE INTO berechtigung_kunden (berechtigung_id, kunde_id, lastchange_berechtigung_kunden) VALUES (?, ?, datetime('now'))"
                    Using command As New SQLiteCommand(query, connection, trans)
                        command.Parameters.Add("@berechtigung_id", DbType.Int32)
                        command.Parameters.Add("@kunde_id", DbType.Int32)
                        command.Prepare()
                        For Each record As Object In zuordnungRecords
                            command.Parameters("@berechtigung_id").Value = record.berechtigung_id
                            command.Parameters("@kunde_id").Value = record.kunde_id
                            command.ExecuteNonQuery()
                        Next
                    End Using
                    trans.Commit()
                    Return True
                Catch ex As Exception
                    trans.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt den neuesten Zeitstempel von Änderungen in der Datenbank
    ''' Wichtig für die Synchronisation: Vergleich mit Serverstand
    ''' </summary>
    ''' <returns>Den neuesten Zeitstempel als DateTime</returns>
    Public Function getLatestChanges() As DateTime
        ' Liste der Tabellen, die synchronisiert werden
        Dim tablesToCheck As New List(Of String) From {
            "berechtigung", "berechtigung_kunden",
            "changelog", "datei", "ebene", "hinweis", "hinweis_ok",
            "icon", "kunde", "licens", "selects",
            "selects_content", "selects", "text",
            "zentraltext", "zuordnung_datei_ebene",
            "zuordnung_datei_selects_content",
            "zuordnung_ebene_ebene", "zuordnung_selects_ebene",
            "zuordnung_zentraltext"
        }

        ' MinValue is only the starting point of the maximum search; when every table returns the
        ' fixed fallback string, the result is that fallback timestamp.
        Dim latestTimestamp As DateTime = DateTime.MinValue
        ' Only the largest value is kept, so the repeated "selects" entry just runs the same query
        ' twice without changing the result.
        For Each tableName In tablesToCheck
            Dim tableChange As String = GetLastChangeForTable(tableName)
            If Not String.IsNullOrEmpty(tableChange) Then
                ' DateTime.Parse uses the current culture and has no Try around it, so a stored
                ' value it cannot read throws to the caller of getLatestChanges.
                Dim tableDate As DateTime = DateTime.Parse(tableChange)
                ' Example: tables returning the fallback, then a later stamp, then an earlier one
                ' leave latestTimestamp at the later stamp.
                If tableDate > latestTimestamp Then
                    latestTimestamp = tableDate
                End If
            End If
        Next

        ' The parsed DateTime carries no offset (Kind Unspecified); stamps written by the inserts
        ' here are UTC, which matters when comparing against another clock.
        Return latestTimestamp
    End Function

    ''' <summary>
    ''' Holt den Zeitstempel der letzten Änderung für eine bestimmte Tabelle
    ''' </summary>
    ''' <param name="tableName">Der Name der Tabelle</param>
    ''' <returns>Der Zeitstempel als String oder leer bei Fehler</returns>
    Public Function GetLastChangeForTable(tableName As String) As String
        ' Every failure path, including a null name or a query error, yields the same fixed
        ' fallback string, so callers cannot tell a missing column from an error or an empty
        ' table.
        Try
            ' Nur einfache Tabellennamen zulassen
            If Not Regex.IsMatch(tableName, "^[A-Za-z0-9_]+$") Then
                Return "1900-01-01 00:00:00"
            End If

            ' Bestimme den korrekten Spaltennamen je nach Tabelle
            Dim changeColumn As String

            ' For lowercase table names the explicit cases give the same name as the default rule.
            ' They differ only in casing, which the case-insensitive comparison below ignores:
            ' "Ebene" gives lastchange_Ebene, which still matches a lastchange_ebene column.
            Select Case tableName.ToLower()
                Case "berechtigung_kunden"
                    changeColumn = "lastchange_berechtigung_kunden"
                Case "zuordnung_datei_ebene"
                    changeColumn = "lastchange_zuordnung_datei_ebene"
                Case "zuordnung_datei_selects_content"
                    changeColumn = "lastchange_zuordnung_datei_selects_content"
                Case "zuordnung_ebene_ebene"
                    changeColumn = "lastchange_zuordnung_ebene_ebene"
                Case "zuordnung_selects_ebene"
                    changeColumn = "lastchange_zuordnung_selects_ebene"
                Case "zuordnung_zentraltext"
                    changeColumn = "lastchange_zuordnung_zentraltext"
                Case Else
                    ' Standard-Format für andere Tabellen
                    changeColumn = "lastchange_" & tableName
            End Select

            ' Prüfen, ob die Spalte existiert
            Dim checkColumnQuery As String = "PRAGMA table_info(" & tableName & ")"
            Dim columnsDataTable As DataTable = ExecuteQuery(checkColumnQuery, Nothing)

            Dim columnExists As Boolean = False
            For Each row As DataRow In columnsDataTable.Rows
                ' The comparison lowercases both sides, so column casing in the schema does not
                ' matter.
                If row("name").ToString().ToLower() = changeColumn.ToLower() Then
                    columnExists = True
                    Exit For
                End If
            Next

            ' Wenn die Spalte nicht existiert, Standard-Zeitstempel zurückgeben
            If Not columnExists Then
                Return "1900-01-01 00:00:00"
            End If

            ' Hole den letzten Zeitstempel
            Dim query As String = "SELECT MAX(" & changeColumn & ") as max_change FROM " & tableName
            ' MAX compares the stored text; the YYYY-MM-DD HH:MM:SS form that datetime('now')
            ' writes sorts the same way as time, so the latest stamp wins. The command is created
            ' without a transaction.
            Using cmd As New SQLiteCommand(query, connection)
                Dim result = cmd.ExecuteScalar()

                ' An empty table makes MAX return NULL, which arrives as DBNull and falls through
                ' to the fallback.
                If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                    Return result.ToString()
                End If
            End Using

            ' Fallback: Kein Zeitstempel gefunden
            Return "1900-01-01 00:00:00"
        Catch ex As Exception
            ' Bei Fehler: Standard-Zeitstempel zurückgeben
            Return "1900-01-01 00:00:00"
        End Try
    End Function

    ''' <summary>
    ''' Fügt einen Text-Eintrag mit spezifischer ID in die Datenbank ein
    ''' WICHTIG: Bei Synchronisierung empfangene Texte haben nicht unbedingt ID=0
    ''' </summary>
    Public Function InsertTextWithId(text_id As Integer,
                                     inhalt As String,
                                     format As String,
                                     art As String,
                                     sprache As String,
                                     ref_id As System.Nullable(Of Integer)) As Boolean
        ' Writes one text row with the caller's text_id; a key conflict replaces the existing row.
        ' It uses the connection without an explicit transaction and returns False on any
        ' exception.
        Try
            Dim query As String = "INSERT OR REPLACE INTO text (text_id, inhalt, format, art, sprache, ref_id, lastchange_text) VALUES (?, ?, ?, ?, ?, ?, datetime('now'))"

            Using command As New SQLiteCommand(query, connection)
                ' AddWithValue order must match the column list because the placeholders are
                ' positional.
                command.Parameters.AddWithValue("@text_id", text_id)
                ' Both an empty string and the literal text "NULL" become a database NULL for
                ' inhalt and format: "" and "NULL" store NULL, while " " is kept as it is.
                command.Parameters.AddWithValue("@inhalt", If(String.IsNullOrEmpty(inhalt) OrElse inhalt = "NULL", DBNull.Value, CObj(inhalt)))
                command.Parameters.AddWithValue("@format", If(String.IsNullOrEmpty(format) OrElse format = "NULL", DBNull.Value, CObj(format)))
                ' art and sprache map only Nothing to NULL, so an empty string is stored as an
                ' empty string, unlike inhalt and format.
                command.Parameters.AddWithValue("@art", If(art Is Nothing, DBNull.Value, CObj(art)))
                command.Parameters.AddWithValue("@sprache", If(sprache Is Nothing, DBNull.Value, CObj(sprache)))
                ' ref_id without a value becomes NULL; CObj boxes the other branch so that both
                ' sides of If share type Object.
                command.Parameters.AddWithValue("@ref_id", If(ref_id.HasValue, CObj(ref_id.Value), DBNull.Value))

                command.ExecuteNonQuery()
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
