Imports System.Data.SQLite

Partial Public Class Class_sqli
    
    ''' <summary>
    ''' Returns True when the helper reports at least one affected row. This is a plain INSERT, so a
    ''' repeated pair is not replaced; whether it is rejected depends on the table's constraints.
    ''' There is no Try here, so anything the helper throws reaches the caller.
    ''' </summary>
    Public Function InsertZuordnungDateiEbene(datei_id As Long, ebene_id As Long) As Boolean
        Dim sql = "INSERT INTO zuordnung_datei_ebene (datei_id, ebene_id) VALUES (@datei_id, @ebene_id)"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@datei_id", datei_id}, {"@ebene_id", ebene_id}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    ''' <summary>
    ''' The argument order is selects_content_id first and then datei_id, the reverse of
    ''' InsertZuordnungDateiEbene, so callers must not swap the two ids.
    ''' </summary>
    Public Function InsertZuordnungDateiSelectsContent(selects_content_id As Long, datei_id As Long) As Boolean
        Dim sql = "INSERT INTO zuordnung_datei_selects_content (selects_content_id, datei_id) VALUES (@selects_content_id, @datei_id)"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@selects_content_id", selects_content_id}, {"@datei_id", datei_id}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    ''' <summary>
    ''' Links one ebene row to another through ref_ebene_id. Nothing here stops ebene_id and
    ''' ref_ebene_id from being equal.
    ''' </summary>
    Public Function InsertZuordnungEbeneEbene(ebene_id As Long, ref_ebene_id As Long) As Boolean
        Dim sql = "INSERT INTO zuordnung_ebene_ebene (ebene_id, ref_ebene_id) VALUES (@ebene_id, @ref_ebene_id)"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@ebene_id", ebene_id}, {"@ref_ebene_id", ref_ebene_id}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    ''' <summary>
    ''' Same pattern as the other mapping inserts: one plain INSERT, with True only if a row was
    ''' written.
    ''' </summary>
    Public Function InsertZuordnungSelectsEbene(selects_id As Long, ref_ebene_id As Long) As Boolean
        Dim sql = "INSERT INTO zuordnung_selects_ebene (selects_id, ref_ebene_id) VALUES (@selects_id, @ref_ebene_id)"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@selects_id", selects_id}, {"@ref_ebene_id", ref_ebene_id}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    ''' <summary>
    ''' Associates a zentraltext with an ebene. There is no existence check on either id before
    ''' inserting.
    ''' </summary>
    Public Function InsertZuordnungZentraltext(zentraltext_id As Long, ebene_id As Long) As Boolean
        Dim sql = "INSERT INTO zuordnung_zentraltext (zentraltext_id, ebene_id) VALUES (@zentraltext_id, @ebene_id)"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@zentraltext_id", zentraltext_id}, {"@ebene_id", ebene_id}
        }
        Return ExecuteNonQuery(sql, parameters) > 0
    End Function

    ''' <summary>
    ''' Every *WithId method uses positional ? placeholders. The names given to AddWithValue are not
    ''' matched against the statement, so values bind in the order they are added, and that order
    ''' must follow the column list. True is returned whenever ExecuteNonQuery does not throw. Any
    ''' exception, including a missing connection, collapses to False with no detail.
    ''' </summary>
    Public Function InsertBerechtigungWithId(berechtigung_id As Integer, ebene_id As Integer, berechtigungErforderlich As String, berechtigungTechnikerErforderlich As String) As Boolean
        Try
            ' With OR REPLACE, a conflicting existing row is deleted and the new one inserted.
            ' Columns not listed here therefore lose their old values. datetime('now') is UTC
            ' text, not local time.
            Dim sql = "INSERT OR REPLACE INTO berechtigung (berechtigung_id, ebene_id, BerechtigungErforderlich, BerechtigungTechnikerErforderlich, lastchange_berechtigung) VALUES (?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@berechtigung_id", berechtigung_id)
                cmd.Parameters.AddWithValue("@ebene_id", ebene_id)
                cmd.Parameters.AddWithValue("@berechtigungErforderlich", berechtigungErforderlich)
                cmd.Parameters.AddWithValue("@berechtigungTechnikerErforderlich", berechtigungTechnikerErforderlich)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same upsert pattern for changelog rows. The json text is stored as given, with no
    ''' validation.
    ''' </summary>
    Public Function InsertChangelogWithId(changelog_id As Integer, licens_id As Integer, json As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO changelog (changelog_id, licens_id, json, lastchange_changelog) VALUES (?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@changelog_id", changelog_id)
                cmd.Parameters.AddWithValue("@licens_id", licens_id)
                cmd.Parameters.AddWithValue("@json", json)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The file metadata row is written as passed. Size is an Integer, so values beyond Int32
    ''' cannot be passed in.
    ''' </summary>
    Public Function InsertDateiWithId(datei_id As Integer, dateiname As String, dateiart As String, size As Integer, format As String, zeichnungsnummer As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO datei (datei_id, dateiname, dateiart, size, format, zeichnungsnummer, lastchange_datei) VALUES (?, ?, ?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@datei_id", datei_id)
                cmd.Parameters.AddWithValue("@dateiname", dateiname)
                cmd.Parameters.AddWithValue("@dateiart", dateiart)
                cmd.Parameters.AddWithValue("@size", size)
                cmd.Parameters.AddWithValue("@format", format)
                cmd.Parameters.AddWithValue("@zeichnungsnummer", zeichnungsnummer)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Position and colour components (alpha, r, g, b) are stored as plain integers with no range
    ''' check, so values outside 0–255 are kept unchanged.
    ''' </summary>
    Public Function InsertEbeneWithId(ebene_id As Integer, internebezeichnung As String, icon_id As Integer, x As Integer, y As Integer, alpha As Integer, r As Integer, g As Integer, b As Integer) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO ebene (ebene_id, internebezeichnung, icon_id, x, y, alpha, r, g, b, lastchange_ebene) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@ebene_id", ebene_id)
                cmd.Parameters.AddWithValue("@internebezeichnung", internebezeichnung)
                cmd.Parameters.AddWithValue("@icon_id", icon_id)
                cmd.Parameters.AddWithValue("@x", x)
                cmd.Parameters.AddWithValue("@y", y)
                cmd.Parameters.AddWithValue("@alpha", alpha)
                cmd.Parameters.AddWithValue("@r", r)
                cmd.Parameters.AddWithValue("@g", g)
                cmd.Parameters.AddWithValue("@b", b)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A gueltig_ab without a value is stored as NULL. Because NULL never satisfies gueltig_ab
    ''' &lt;= date('now'), such a notice is never returned by GetCurrentActiveHinweis or
    ''' GetCurrentHinweisForDialog.
    ''' </summary>
    Public Function InsertHinweisWithId(hinweis_id As Integer, gueltig_ab As Date?, text_de As String, text_gb As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO hinweis (hinweis_id, gueltig_ab, text_de, text_gb, lastchange_hinweis) VALUES (?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@hinweis_id", hinweis_id)
                ' CObj gives both branches of If the common type Object, so a Date and
                ' DBNull.Value can share one expression.
                cmd.Parameters.AddWithValue("@gueltig_ab", If(gueltig_ab.HasValue, CObj(gueltig_ab.Value), DBNull.Value))
                cmd.Parameters.AddWithValue("@text_de", text_de)
                cmd.Parameters.AddWithValue("@text_gb", text_gb)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Upserts a confirmation row by its own id. The parameter named datetime does not affect the
    ''' datetime('now') call, which lives inside the SQL string.
    ''' </summary>
    Public Function InsertHinweisOkWithId(hinweis_ok_id As Integer, hinweis_id As Integer, license_id As Integer, datetime As Date?) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO hinweis_ok (hinweis_ok_id, hinweis_id, license_id, datetime, lastchange_hinweis_ok) VALUES (?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@hinweis_ok_id", hinweis_ok_id)
                cmd.Parameters.AddWithValue("@hinweis_id", hinweis_id)
                cmd.Parameters.AddWithValue("@license_id", license_id)
                cmd.Parameters.AddWithValue("@datetime", If(datetime.HasValue, CObj(datetime.Value), DBNull.Value))

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' dateivorhanden is nullable and maps to SQL NULL when it has no value, using the same
    ''' CObj/DBNull pattern as the other date columns.
    ''' </summary>
    Public Function InsertIconWithId(icon_id As Integer, dateiname As String, dateiart As String, size As Integer, dateivorhanden As Date?) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO icon (icon_id, dateiname, dateiart, size, dateivorhanden, lastchange_icon) VALUES (?, ?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@icon_id", icon_id)
                cmd.Parameters.AddWithValue("@dateiname", dateiname)
                cmd.Parameters.AddWithValue("@dateiart", dateiart)
                cmd.Parameters.AddWithValue("@size", size)
                cmd.Parameters.AddWithValue("@dateivorhanden", If(dateivorhanden.HasValue, CObj(dateivorhanden.Value), DBNull.Value))

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Customer upsert keyed by kunde_id. kundennummer is stored as text, so leading zeros survive.
    ''' </summary>
    Public Function InsertKundeWithId(kunde_id As Integer, name As String, kundennummer As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO kunde (kunde_id, name, kundennummer, lastchange_kunde) VALUES (?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@kunde_id", kunde_id)
                cmd.Parameters.AddWithValue("@name", name)
                cmd.Parameters.AddWithValue("@kundennummer", kundennummer)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Eight values bind to eight placeholders in this exact order. date_lastseen becomes NULL when
    ''' it is empty.
    ''' </summary>
    Public Function InsertLicensWithId(licens_id As Integer, kunde_id As Integer, serialnumber As String, admin As String, techniker As String, ausgabename As String, email As String, date_lastseen As Date?) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO licens (licens_id, kunde_id, serialnumber, admin, techniker, ausgabename, email, date_lastseen, lastchange_licens) VALUES (?, ?, ?, ?, ?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@licens_id", licens_id)
                cmd.Parameters.AddWithValue("@kunde_id", kunde_id)
                cmd.Parameters.AddWithValue("@serialnumber", serialnumber)
                cmd.Parameters.AddWithValue("@admin", admin)
                cmd.Parameters.AddWithValue("@techniker", techniker)
                cmd.Parameters.AddWithValue("@ausgabename", ausgabename)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.Parameters.AddWithValue("@date_lastseen", If(date_lastseen.HasValue, CObj(date_lastseen.Value), DBNull.Value))

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Thirteen AddWithValue calls feed thirteen ? placeholders. Inserting or moving one call
    ''' shifts every later value into the wrong column without raising an error.
    ''' </summary>
    Public Function InsertSelectWithId(selects_id As Integer, x As Integer, y As Integer, alpha As Integer, r As Integer, g As Integer, b As Integer, icon_id As Integer, ebene_alpha As Integer, ebene_r As Integer, ebene_g As Integer, ebene_b As Integer, internebezeichnung As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO selects (selects_id, x, y, alpha, r, g, b, icon_id, ebene_alpha, ebene_r, ebene_g, ebene_b, internebezeichnung, lastchange_selects) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@selects_id", selects_id)
                cmd.Parameters.AddWithValue("@x", x)
                cmd.Parameters.AddWithValue("@y", y)
                cmd.Parameters.AddWithValue("@alpha", alpha)
                cmd.Parameters.AddWithValue("@r", r)
                cmd.Parameters.AddWithValue("@g", g)
                cmd.Parameters.AddWithValue("@b", b)
                cmd.Parameters.AddWithValue("@icon_id", icon_id)
                cmd.Parameters.AddWithValue("@ebene_alpha", ebene_alpha)
                cmd.Parameters.AddWithValue("@ebene_r", ebene_r)
                cmd.Parameters.AddWithValue("@ebene_g", ebene_g)
                cmd.Parameters.AddWithValue("@ebene_b", ebene_b)
                cmd.Parameters.AddWithValue("@internebezeichnung", internebezeichnung)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Upserts a content entry belonging to a selects row. selects_id is not checked for existence
    ''' here.
    ''' </summary>
    Public Function InsertSelectsContentWithId(selects_content_id As Integer, selects_id As Integer, name As String) As Boolean
        Try
            Dim sql = "INSERT OR REPLACE INTO selects_content (selects_content_id, selects_id, name, lastchange_selects_content) VALUES (?, ?, ?, datetime('now'))"

            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@selects_content_id", selects_content_id)
                cmd.Parameters.AddWithValue("@selects_id", selects_id)
                cmd.Parameters.AddWithValue("@name", name)

                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns at most one row: the newest notice whose gueltig_ab is on or before today's UTC
    ''' date. If gueltig_ab is stored as text with a time part, it compares greater than the bare
    ''' date string for the same day, so such a notice only qualifies the following day. Errors
    ''' yield an empty table, which callers read as "no notice".
    ''' </summary>
    Public Function GetCurrentActiveHinweis() As DataTable
        Try
            Dim sql = "SELECT * FROM hinweis WHERE gueltig_ab <= date('now') ORDER BY gueltig_ab DESC LIMIT 1"
            Return ExecuteQuery(sql, Nothing)
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no notice is active. It returns False when the license is unknown or any
    ''' step throws, so an error looks the same as "not confirmed".
    ''' </summary>
    Public Function IsCurrentHinweisConfirmedForLicense(licenseKey As String) As Boolean
        Try
            Dim currentHinweis = GetCurrentActiveHinweis()
            If currentHinweis.Rows.Count = 0 Then
                Return True ' No current hint, consider as confirmed
            End If

            ' LIMIT 1 in the query guarantees Rows(0) is the single newest active notice.
            Dim hinweisId As Integer = Convert.ToInt32(currentHinweis.Rows(0)("hinweis_id"))

            ' Get license_id from licens table using serialnumber
            Dim licenseId = GetLicenseIdByKey(licenseKey)
            ' Both Nothing and DBNull are treated as an unknown serial number, covering a missing
            ' row and a NULL licens_id alike.
            If licenseId Is Nothing OrElse licenseId Is DBNull.Value Then
                Return False
            End If

            ' This is the same count as IsHinweisAlreadyConfirmed, but licenseId is passed as the
            ' raw object from ExecuteScalar rather than being converted to Int64 first.
            Dim sql = "SELECT COUNT(*) FROM hinweis_ok WHERE hinweis_id = @hinweis_id AND license_id = @license_id"
            Dim parameters As New Dictionary(Of String, Object) From {
            {"@hinweis_id", hinweisId},
            {"@license_id", licenseId}
        }

            Dim result = ExecuteScalar(sql, parameters)
            ' Any count of 1 or more counts as confirmed, so duplicate hinweis_ok rows do no harm
            ' here.
            Return Convert.ToInt32(result) > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: find the active notice, resolve the license, skip if it is
    ''' already confirmed, otherwise insert. It returns True both for a new confirmation and for an
    ''' existing one, and False when there is no notice or no license.
    ''' </summary>
    Public Function ConfirmCurrentHinweisForLicense(licenseKey As String) As Boolean
        Try
            Dim currentHinweis = GetCurrentActiveHinweis()
            If currentHinweis.Rows.Count = 0 Then
                Return False ' No current hint to confirm
            End If

            Dim hinweisId As Integer = Convert.ToInt32(currentHinweis.Rows(0)("hinweis_id"))

            Dim licenseId = GetLicenseIdByKey(licenseKey)
            If licenseId Is Nothing OrElse licenseId Is DBNull.Value Then
                Return False ' License not found
            End If

            ' Check if already confirmed
            If IsHinweisAlreadyConfirmed(hinweisId, Convert.ToInt64(licenseId)) Then
                ' Returning early prevents a second hinweis_ok row for the same notice and
                ' license.
                Return True ' Already confirmed
            End If

            ' The result of InsertHinweisOk is not inspected. True is returned as long as the call
            ' does not throw.
            InsertHinweisOk(hinweisId, Convert.ToInt64(licenseId), Nothing, DateTime.Now)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter and ordering as GetCurrentActiveHinweis but selects only the four
    ''' columns needed for display.
    ''' </summary>
    Public Function GetCurrentHinweisForDialog() As DataTable
        Try
            Dim sql = "SELECT hinweis_id, gueltig_ab, text_de, text_gb FROM hinweis WHERE gueltig_ab <= date('now') ORDER BY gueltig_ab DESC LIMIT 1"
            Return ExecuteQuery(sql, Nothing)
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' COUNT(*) &gt; 0 decides the result. Any exception returns False, which makes
    ''' ConfirmCurrentHinweisForLicense go on and insert.
    ''' </summary>
    Private Function IsHinweisAlreadyConfirmed(hinweisId As Integer, licenseId As Long) As Boolean
        Try
            Dim sql = "SELECT COUNT(*) FROM hinweis_ok WHERE hinweis_id = @hinweis_id AND license_id = @license_id"
            Dim parameters As New Dictionary(Of String, Object) From {
            {"@hinweis_id", hinweisId},
            {"@license_id", licenseId}
        }

            Dim result = ExecuteScalar(sql, parameters)
            Return Convert.ToInt32(result) > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw ExecuteScalar value, the licens_id of the first matching row, so callers
    ''' must handle Nothing and DBNull. The serial number must match exactly.
    ''' </summary>
    Private Function GetLicenseIdByKey(licenseKey As String) As Object
        Try
            Dim sql = "SELECT licens_id FROM licens WHERE serialnumber = @serialnumber"
            Dim parameters As New Dictionary(Of String, Object) From {
            {"@serialnumber", licenseKey}
        }

            Return ExecuteScalar(sql, parameters)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each ALTER runs in its own Try so that one failure, such as the column already existing,
    ''' does not stop the rest. SQLite has no ADD COLUMN IF NOT EXISTS.
    ''' </summary>
    Public Sub AddMissingLastChangeColumns()
        Try
            Dim tables = {
            "ALTER TABLE text ADD COLUMN lastchange_text DATETIME DEFAULT CURRENT_TIMESTAMP",
            "ALTER TABLE hinweis ADD COLUMN lastchange_hinweis DATETIME DEFAULT CURRENT_TIMESTAMP",
            "ALTER TABLE icon ADD COLUMN lastchange_icon DATETIME DEFAULT CURRENT_TIMESTAMP"
        }

            ' Statements run in array order. A failure on one is swallowed and the loop moves on.
            For Each sql As String In tables
                Try
                    ExecuteNonQuery(sql, Nothing)
                Catch ex As Exception
                    ' Ignore if column already exists
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' synchronous OFF skips syncing to disk and journal_mode MEMORY keeps the rollback journal in
    ''' RAM. A crash or power loss while these are active can leave the database file damaged, so
    ''' DisableBatchMode needs to follow the bulk work. cache_size 10000 is a page count.
    ''' </summary>
    Public Sub EnableBatchMode()
        Try
            ExecuteNonQuery("PRAGMA synchronous = OFF", Nothing)
            ExecuteNonQuery("PRAGMA journal_mode = MEMORY", Nothing)
            ExecuteNonQuery("PRAGMA cache_size = 10000", Nothing)
            ExecuteNonQuery("PRAGMA temp_store = MEMORY", Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub DisableBatchMode()
        Try
            ExecuteNonQuery("PRAGMA synchronous = FULL", Nothing)
            ExecuteNonQuery("PRAGMA journal_mode = DELETE", Nothing)
            ExecuteNonQuery("PRAGMA cache_size = 2000", Nothing)
            ExecuteNonQuery("PRAGMA temp_store = DEFAULT", Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Records are late-bound objects, and members such as record.text_id are resolved at run time.
    ''' A record missing a member throws, which rolls back the whole batch. A Nothing or empty list
    ''' returns True without opening a transaction.
    ''' </summary>
    Public Function InsertTextBatch(textRecords As List(Of Object)) As Boolean
        Try
            If textRecords Is Nothing OrElse textRecords.Count = 0 Then Return True

            ' One transaction for the whole list means either every row is committed or none is.
            ' This also avoids a separate commit per row.
            Using transaction = connection.BeginTransaction()
                Try
                    Dim sql = "INSERT OR REPLACE INTO text (text_id, inhalt, format, art, sprache, ref_id) VALUES (?, ?, ?, ?, ?, ?)"

                    ' Parameters are created and prepared once, and only their values change per
                    ' record. They bind positionally, in the order added.
                    Using cmd As New SQLiteCommand(sql, connection, transaction)
                        cmd.Parameters.Add("@text_id", DbType.Int32)
                        cmd.Parameters.Add("@inhalt", DbType.String)
                        cmd.Parameters.Add("@format", DbType.String)
                        cmd.Parameters.Add("@art", DbType.String)
                        cmd.Parameters.Add("@sprache", DbType.String)
                        cmd.Parameters.Add("@ref_id", DbType.Int32)

                        cmd.Prepare()

                        For Each record In textRecords
                            cmd.Parameters("@text_id").Value = record.text_id
                            ' Only inhalt and format turn the literal string "NULL" into SQL NULL.
                            ' For example, inhalt "NULL" is stored as NULL, while art "NULL" is
                            ' stored as the text NULL, because art, sprache and ref_id only map
                            ' Nothing.
                            cmd.Parameters("@inhalt").Value = If(record.inhalt IsNot Nothing AndAlso CStr(record.inhalt) <> "NULL", record.inhalt, DBNull.Value)
                            cmd.Parameters("@format").Value = If(record.format IsNot Nothing AndAlso CStr(record.format) <> "NULL", record.format, DBNull.Value)
                            cmd.Parameters("@art").Value = If(record.art IsNot Nothing, record.art, DBNull.Value)
                            cmd.Parameters("@sprache").Value = If(record.sprache IsNot Nothing, record.sprache, DBNull.Value)
                            ' If ref_id holds a non-integer value, the Int32 parameter conversion
                            ' throws when the command runs, which aborts the batch.
                            cmd.Parameters("@ref_id").Value = If(record.ref_id IsNot Nothing, record.ref_id, DBNull.Value)

                            cmd.ExecuteNonQuery()
                        Next
                    End Using

                    ' Commit runs only after every record executed without an exception.
                    transaction.Commit()
                    Return True
                Catch ex As Exception
                    ' Rolls back all rows written in this call, then reports False. The outer
                    ' Catch covers failures before the transaction exists, such as
                    ' BeginTransaction itself.
                    transaction.Rollback()
                    Return False
                End Try
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
