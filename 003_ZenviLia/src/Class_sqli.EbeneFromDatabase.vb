Imports Newtonsoft.Json
Imports System.Data.SQLite

Partial Public Class Class_sqli

#Region "Texte - Tabelle für Zentraltext"

    ' Text-Eintrag mit spezifischer ZentralText_ID erstellen oder aktualisieren
    Public Function InsertZentraltextWithId(zentraltext_id As Integer, sprache As String, inhalt As String, format As String) As Boolean
        Try
            ' The placeholders are positional, so SQLite binds the values in the order they are
            ' added, not by the names given to AddWithValue. Keep the four AddWithValue calls in
            ' the column order id, sprache, inhalt, format. INSERT OR REPLACE deletes any row that
            ' conflicts on a unique key and inserts a new one, so columns not listed here do not
            ' survive a replace. datetime('now') stores UTC.
            Dim sql As String = "INSERT OR REPLACE INTO zentraltext (zentraltext_id, sprache, inhalt, format, lastchange_zentraltext) VALUES (?, ?, ?, ?, datetime('now'))"
            Using cmd As New SQLiteCommand(sql, connection)
                cmd.Parameters.AddWithValue("@zentraltext_id", zentraltext_id)
                cmd.Parameters.AddWithValue("@sprache", sprache)
                ' Only Nothing is stored as SQL NULL. An empty string is stored as ''.
                cmd.Parameters.AddWithValue("@inhalt", If(inhalt Is Nothing, DBNull.Value, CType(inhalt, Object)))
                cmd.Parameters.AddWithValue("@format", If(format Is Nothing, DBNull.Value, CType(format, Object)))
                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            ' Every failure, including a closed connection or a constraint error, is reported only
            ' as False, and the exception is discarded.
            Return False
        End Try
    End Function


#End Region

#Region "Ebene aus der Datenbank"

    ' Ebene abrufen
    Public Function GetEbeneFromDatabase(ebeneId As Long) As Object
        Try


            ' Basis-Daten der Ebene laden
            Dim result As DataTable = ExecuteQuery("SELECT * FROM ebene WHERE ebene_id = @ebene_id", New Dictionary(Of String, Object) From {
                {"@ebene_id", ebeneId}
            })

            ' An unknown id and a failure both return Nothing, so a caller cannot tell them apart.
            If result.Rows.Count = 0 Then Return Nothing

            Dim ebeneRow As DataRow = result.Rows(0)

            ' Ebene-Objekt erstellen
            Dim ebene = CreateEbeneFromRow(ebeneRow)

            ' Buttons (untergeordnete Ebenen) laden
            Dim buttons As List(Of Object) = GetButtonsForEbeneFromDatabase(ebeneId)

            ' Selects auf dieser Ebene laden
            Dim selects As List(Of Object) = GetSelectsForEbeneFromDatabase(ebeneId)

            ' Dokumente (inkl. übergeordnete Ebenen) laden
            Dim dokumente As List(Of Object) = GetDokumenteForEbeneFromDatabase(ebeneId)

            ' The property names ebene, buttons, selects and dokumente are taken from the local
            ' variable names. Renaming a variable renames the returned member.
            Return New With {ebene, buttons, selects, dokumente}

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function CreateEbeneFromRow(ebeneRow As DataRow) As Object
        Try


            ' The text table is shared by levels, selects, options and files. An entry is found by
            ' ref_id together with art, so the art key decides which kind of object ref_id refers
            ' to.
            Dim ebeneName = GetTextForReference(Convert.ToInt64(ebeneRow("ebene_id")), "ebene_name")
            Dim erklarungen As List(Of Object) = GetEbenenTexteForEbene(Convert.ToInt64(ebeneRow("ebene_id")))
            Dim berechtigung = GetBerechtigungForEbene(Convert.ToInt64(ebeneRow("ebene_id")))
            Dim referenzen As List(Of Long) = GetReferenzenForEbene(Convert.ToInt64(ebeneRow("ebene_id")))

            Dim internebezeichnung = GetTextForReference(Convert.ToInt64(ebeneRow("ebene_id")), "ebene_text1")
            Dim kommentar = GetTextForReference(Convert.ToInt64(ebeneRow("ebene_id")), "ebene_text2")


            Return New With {
                 .id = Convert.ToInt64(ebeneRow("ebene_id")),                                        ' ebeneId
                 .name = ebeneName,                                                                  ' ebeneName()
                 .format = New With {
                  .alpha = If(IsDBNull(ebeneRow("alpha")), 255, Convert.ToInt32(ebeneRow("alpha"))),          ' alpha
                  .r = If(IsDBNull(ebeneRow("r")), 255, Convert.ToInt32(ebeneRow("r"))),                      ' r
                  .g = If(IsDBNull(ebeneRow("g")), 255, Convert.ToInt32(ebeneRow("g"))),                      ' g
                  .b = If(IsDBNull(ebeneRow("b")), 255, Convert.ToInt32(ebeneRow("b"))),                      ' b
                  .x = If(IsDBNull(ebeneRow("x")), 0, Convert.ToInt32(ebeneRow("x"))),                        ' x
                  .y = If(IsDBNull(ebeneRow("y")), 0, Convert.ToInt32(ebeneRow("y"))),                        ' y
                  .icon = If(IsDBNull(ebeneRow("icon_id")), 0, Convert.ToInt32(ebeneRow("icon_id"))),         ' iconId
                  .internebezeichnung = If(IsDBNull(ebeneRow("internebezeichnung")), "", ebeneRow("internebezeichnung").ToString()), ' internebezeichnung
                  .text1 = internebezeichnung,                                                       ' internebezeichnungText
                  .text2 = kommentar                                                                 ' kommentarText
                 },
                 .ebene = New With {
                  .alpha = If(IsDBNull(ebeneRow("ebene_alpha")), 255, Convert.ToInt32(ebeneRow("ebene_alpha"))),  ' ebeneAlpha
                  .r = If(IsDBNull(ebeneRow("ebene_r")), 255, Convert.ToInt32(ebeneRow("ebene_r"))),              ' ebeneR
                  .g = If(IsDBNull(ebeneRow("ebene_g")), 255, Convert.ToInt32(ebeneRow("ebene_g"))),              ' ebeneG
                  .b = If(IsDBNull(ebeneRow("ebene_b")), 255, Convert.ToInt32(ebeneRow("ebene_b")))               ' ebeneB
                 },
                 .ebenentexte = erklarungen,
                 .rechte = berechtigung,
                 .ref = referenzen
             }
        Catch ex As Exception
            ' This fallback object has no ebenentexte, rechte, ref or format.text1/text2.
            ' Consumers must tolerate these members being absent.
            Return New With {.id = Convert.ToInt64(ebeneRow("ebene_id")),
                        .name = New With {.lng_de = "Fehler", .lng_gb = "Error"},
                        .format = New With {.alpha = 255, .r = 255, .g = 255, .b = 255, .x = 0, .y = 0, .icon = 0, .internebezeichnung = ""},
                        .ebene = New With {.alpha = 255, .r = 255, .g = 255, .b = 255}
                    }
        End Try
    End Function

    ' Methode zum Abrufen der Buttons für eine Ebene
    Private Function GetButtonsForEbeneFromDatabase(ebeneId As Long) As List(Of Object)
        Try
            Dim buttons As New List(Of Object)

            ' SQL-Abfrage zum Abrufen aller untergeordneten Ebenen
            Dim sql As String = "SELECT zee.ebene_id FROM zuordnung_ebene_ebene zee WHERE zee.ref_ebene_id = @ebene_id"
            ' Children are rows whose ref_ebene_id is this level. Each child costs one more query
            ' here, plus the text, rights and reference lookups in CreateEbeneFromRow. The
            ' children's own buttons are not loaded.
            Dim result As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
        {"@ebene_id", ebeneId}
    })

            ' Für jeden gefundenen Button die Ebenen-Daten abrufen
            For Each row As DataRow In result.Rows
                Dim buttonEbeneId As Long = Convert.ToInt64(row("ebene_id"))
                Dim ebeneResult As DataTable = ExecuteQuery("SELECT * FROM ebene WHERE ebene_id = @ebene_id", New Dictionary(Of String, Object) From {
                    {"@ebene_id", buttonEbeneId}
                })

                ' Child ids without a row in ebene are skipped silently.
                If ebeneResult.Rows.Count > 0 Then
                    Dim buttonEbene = CreateEbeneFromRow(ebeneResult.Rows(0))
                    buttons.Add(buttonEbene)
                End If
            Next

            Return buttons

        Catch ex As Exception
            ' Any error yields an empty list, so the level then shows no buttons.
            Return New List(Of Object)
        End Try
    End Function

    ' Methode zum Abrufen der Selects für eine Ebene
    Private Function GetSelectsForEbeneFromDatabase(ebeneId As Long) As List(Of Object)
        Try
            Dim selects As New List(Of Object)
            ' im selects können mehrere eigenschaften für eine ebene sein.
            ' also der wert tot, krank, etc. kommen anhand der reference zu einem erklärungstext.
            ' Hier werdendie mehreren Elemente pro Ebene abgerufen.
            Dim sql As String = "SELECT DISTINCT s.* FROM selects s INNER JOIN zuordnung_selects_ebene zse ON s.selects_id = zse.selects_id WHERE zse.ref_ebene_id = @ebene_id"
            Dim result As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
                {"@ebene_id", ebeneId}
            })

            For Each row As DataRow In result.Rows
                Dim selectsId As Long = Convert.ToInt64(row("selects_id"))

                ' Select-Options laden   z.B. tot, krank, gut etc.
                Dim options As Dictionary(Of Long, Object) = GetSelectOptionsFromDatabase(selectsId)

                ' Ebenen-Zuordnung für diesen Select
                Dim ebenenForSelect As List(Of Long) = GetEbenenForSelect(selectsId)

                ' Texte & Felder (format) für Select-Definition (d.h. Bezeichnung und Inhalt z.B. tot, krank, gut etc.)
                Dim selectName = GetTextForReference(selectsId, "select_field_text1")
                Dim selectcontent = GetTextForReference(selectsId, "select_field_text2")

                Dim select_info = New With {
                                    .oneselect = New With {
                                     .alpha = If(IsDBNull(row("ebene_alpha")), 255, Convert.ToInt32(row("ebene_alpha"))),  ' ebeneAlpha
                                     .r = If(IsDBNull(row("ebene_r")), 255, Convert.ToInt32(row("ebene_r"))),              ' ebeneR
                                     .g = If(IsDBNull(row("ebene_g")), 255, Convert.ToInt32(row("ebene_g"))),              ' ebeneG
                                     .b = If(IsDBNull(row("ebene_b")), 255, Convert.ToInt32(row("ebene_b"))),              ' ebeneB
                                     .x = If(IsDBNull(row("x")), 0, Convert.ToInt32(row("x"))),                            ' x
                                     .y = If(IsDBNull(row("y")), 0, Convert.ToInt32(row("y"))),                            ' y
                                     .icon = If(IsDBNull(row("icon_id")), 0, Convert.ToInt32(row("icon_id"))),             ' iconId
                                     .internebezeichnung = If(IsDBNull(row("internebezeichnung")), "", row("internebezeichnung").ToString()), ' internebezeichnung
                                     .text1 = selectName,
                                     .text2 = selectcontent,
                                     .options = options,
                                     .ebenen = ebenenForSelect
                                    }
                                  }

                selects.Add(select_info)

            Next

            Return selects

        Catch ex As Exception
            Return New List(Of Object)
        End Try
    End Function

    ' Methode zum Abrufen der Selects aus dder Datenbank
    Private Function GetSelectOptionsFromDatabase(selectId As Long) As Dictionary(Of Long, Object)
        Try
            Dim options As New Dictionary(Of Long, Object)


            Dim sql1 As String = "SELECT * FROM selects_content WHERE selects_id = @selects_id"
            Dim result1 As DataTable = ExecuteQuery(sql1, New Dictionary(Of String, Object) From {
                {"@selects_id", selectId}
            })


            For Each row As DataRow In result1.Rows
                Dim contentId As Long = Convert.ToInt64(row("selects_content_id"))

                ' Text aus Textverwaltung für diese Option
                Dim contentName = GetTextForReference(contentId, "select_text")

                ' Sub-Dateien für diese Option (auch hier der Unterschied ob tot, ob krank oder ob gut)
                Dim subDateien As List(Of Long) = GetDateienForSelectContent(contentId)

                ' Options are keyed by selects_content_id. Json.NET writes a Dictionary as a JSON
                ' object whose keys are strings, e.g. "12".
                options(contentId) = New With {
                                    .text = contentName,
                                    .dateien = subDateien
                                    }
            Next

            Return options

        Catch ex As Exception
            Return New Dictionary(Of Long, Object)
        End Try
    End Function


    ' Methode zum Abrufen der Dateien für eine Option eines Selects
    Private Function GetDateienForSelectContent(contentId As Long) As List(Of Long)
        Try
            Dim dateiIds As New List(Of Long)

            ' There is no ORDER BY, so the order of the file ids is not fixed.
            Dim sql As String = "SELECT datei_id FROM zuordnung_datei_selects_content WHERE selects_content_id = @content_id"
            Dim result As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
                {"@content_id", contentId}
            })

            For Each row As DataRow In result.Rows
                dateiIds.Add(Convert.ToInt64(row("datei_id")))
            Next

            Return dateiIds

        Catch ex As Exception
            Return New List(Of Long)
        End Try
    End Function

    ' Methode zum Abrufen der Ebenen für einen Select
    Private Function GetEbenenForSelect(selectId As Long) As List(Of Long)
        Try
            Dim ebenenIds As New List(Of Long)
            ' SQL-Abfrage zum Abrufen aller Zuordnungen eines Selects in andere Ebenen
            Dim sql As String = "SELECT ref_ebene_id FROM zuordnung_selects_ebene WHERE selects_id = @selects_id"
            Dim result As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
            {"@selects_id", selectId}
        })

            For Each row As DataRow In result.Rows
                ebenenIds.Add(Convert.ToInt64(row("ref_ebene_id")))
            Next

            Return ebenenIds

        Catch ex As Exception
            Return New List(Of Long)
        End Try
    End Function

    ' Methode zum Abrufen aller Dokumente für eine Ebene (inklusive übergeordnete Ebenen)
    Private Function GetDokumenteForEbeneFromDatabase(ebeneId As Long) As List(Of Object)
        Try
            Dim dokumente As New List(Of Object)

            ' Alle übergeordneten Ebenen rekursiv finden
            Dim uebergeordneteEbenen As List(Of Long) = GetUebergeordneteEbenen(ebeneId)

            ' Alle Dokumente sammeln, die zu der Ebene und ihren übergeordneten Ebenen gehören
            Dim ebeneIdsString As String = String.Join(",", uebergeordneteEbenen.Select(Function(id) id.ToString()))
            ' The list from GetUebergeordneteEbenen always contains at least ebeneId, so the IN
            ' list is never empty.
            If String.IsNullOrEmpty(ebeneIdsString) Then ebeneIdsString = ebeneId.ToString()

            ' SQL-Abfrage für alle Dokumente der Ebene und ihrer übergeordneten Ebenen zuammeln
            Dim sql As String = "SELECT DISTINCT d.* FROM datei d INNER JOIN zuordnung_datei_ebene zde ON d.datei_id = zde.datei_id WHERE zde.ebene_id IN (" & ebeneIdsString & ")"
            Dim result As DataTable = ExecuteQuery(sql, Nothing)

            For Each row As DataRow In result.Rows
                Dim dateiId As Long = Convert.ToInt64(row("datei_id"))
                Dim dateiName = GetTextForReference(dateiId, "datei")

                ' Referenzen für dieses Dokument laden (zu welchen Ebenen gehört es)
                Dim referenzen As List(Of Long) = GetDokumentReferenzen(dateiId)

                Dim dokument = New With {
                     .id = dateiId,                                                                  ' dateiId
                     .dateiname = If(IsDBNull(row("dateiname")), "", row("dateiname").ToString()),   ' dateiname
                     .dateiart = If(IsDBNull(row("dateiart")), "", row("dateiart").ToString()),      ' dateiart
                     .size = If(IsDBNull(row("size")), 0, Convert.ToInt32(row("size"))),             ' size
                     .name = dateiName,
                     .ref = referenzen                                                               ' referenzen
                 }
                dokumente.Add(dokument)
            Next

            Return dokumente

        Catch ex As Exception
            Return New List(Of Object)
        End Try
    End Function

    ' Methode zum Abrufen aller übergeordneten Ebenen rekursiv
    Private Function GetUebergeordneteEbenen(ebeneId As Long, Optional besucht As List(Of Long) = Nothing) As List(Of Long)
        Try
            ' The list starts with the level itself, so its own documents are always included
            ' alongside the inherited ones.
            Dim result As New List(Of Long) From {ebeneId}
            ' The levels already met on this walk are shared with every recursive call.
            If besucht Is Nothing Then besucht = New List(Of Long)
            besucht.Add(ebeneId)

            ' SQL-Abfrage für direkt übergeordnete Ebenen:
            Dim sql As String = "SELECT ref_ebene_id FROM zuordnung_ebene_ebene WHERE ebene_id = @ebene_id"
            Dim queryResult As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
                {"@ebene_id", ebeneId}
            })

            For Each row As DataRow In queryResult.Rows
                Dim parentEbeneId As Long = Convert.ToInt64(row("ref_ebene_id"))
                ' Ids of 0 or below are not followed, nor levels already met on this walk, so
                ' levels that are each other's parents end the recursion.
                If parentEbeneId > 0 AndAlso Not result.Contains(parentEbeneId) AndAlso Not besucht.Contains(parentEbeneId) Then
                    result.Add(parentEbeneId)

                    ' Rekursiv übergeordnete Ebenen der übergeordneten Ebene abrufen
                    Dim uebergeordneteEbenen As List(Of Long) = GetUebergeordneteEbenen(parentEbeneId, besucht)
                    For Each uebergeordneteEbeneId As Long In uebergeordneteEbenen
                        If Not result.Contains(uebergeordneteEbeneId) Then
                            result.Add(uebergeordneteEbeneId)
                        End If
                    Next
                End If
            Next

            Return result

        Catch ex As Exception
            ' On error only the level's own id is returned, so at least its own documents can
            ' still load.
            Return New List(Of Long) From {ebeneId}
        End Try
    End Function

    ' Methode zum Abrufen eines Textes (inkl zusätzliche Formatinformation, TAB)   (als specher für eine ebene: erklärung, internwe bezeichnung, Kommentar; für die options; sowie für die Dateiverwaltung)
    Private Function GetTextForReference(refId As Long, art As String) As Object
        Try
            Dim sql As String = "SELECT * FROM text WHERE ref_id = @ref_id AND art = @art"
            Dim parameters As New Dictionary(Of String, Object) From {
            {"@ref_id", refId},
            {"@art", art}
        }
            Dim result As DataTable = ExecuteQuery(sql, parameters)

            Dim textDe As String = ""
            Dim textGb As String = ""
            Dim format As Object = Nothing

            For Each row As DataRow In result.Rows
                Dim sprache As String = row("sprache").ToString()
                Dim inhalt As String = If(IsDBNull(row("inhalt")), "", row("inhalt").ToString())

                ' Only "de" and "gb" are read. If several rows share a language, the last row
                ' returned wins.
                If sprache = "de" Then
                    textDe = inhalt
                ElseIf sprache = "gb" Then
                    textGb = inhalt
                End If

                ' Format setzen, falls noch nicht vorhanden
                If format Is Nothing AndAlso Not IsDBNull(row("format")) AndAlso Not String.IsNullOrEmpty(row("format").ToString()) Then
                    Try
                        ' ist das JSON-Format deserialisieren 
                        format = JsonConvert.DeserializeObject(row("format").ToString())
                    Catch
                        ' Bei Fehler: TAB-Objekt als Standard (0,0)
                        format = New With {.x = 0, .y = 0}
                    End Try
                End If
            Next

            ' Falls kein Format gefunden: Standard-Format (0,0)
            If format Is Nothing Then
                ' (0,0) is also used when no row exists for this reference and art, so missing
                ' texts return empty strings with a default position.
                format = New With {.x = 0, .y = 0}
            End If

            Return New With {.lng_de = textDe, .lng_gb = textGb, .format = format}

        Catch ex As Exception
            Return New With {.lng_de = "", .lng_gb = "", .format = New With {.x = 0, .y = 0}}
        End Try
    End Function

    ' Methode zum Abrufen aller Ebenentexte (inkl zusätzliche Formatinformation, TAB)   (als regeltext für eine ebene, also ein text kann so lang sein, dass er mehreezeilig ist, dann gibt es mehrere)
    Private Function GetEbenenTexteForEbene(ebeneId As Long) As List(Of Object)
        Try
            Dim erklarungen As New List(Of Object)

            ' SQL-Abfrage die alle Texte für eine Ebene, geordnet nach Text_id, abruft
            Dim sql As String = "SELECT * FROM text WHERE ref_id = @ref_id AND art = 'ebene' ORDER BY text_id"
            Dim result As DataTable = ExecuteQuery(sql, New Dictionary(Of String, Object) From {
            {"@ref_id", ebeneId}
        })

            ' Alle Texte sammeln und nach Format gruppieren
            Dim textgroups As New Dictionary(Of String, List(Of DataRow))

            ' Alle Zeilen nach Format gruppieren
            For Each row As DataRow In result.Rows
                Dim formatString As String = If(IsDBNull(row("format")), "", row("format").ToString())

                If Not textgroups.ContainsKey(formatString) Then
                    textgroups(formatString) = New List(Of DataRow)
                End If

                textgroups(formatString).Add(row)
            Next

            ' Jede Format-Gruppe als eine Erklärung behandeln
            For Each textgroup As KeyValuePair(Of String, List(Of DataRow)) In textgroups
                Dim textDe As String = ""
                Dim textGb As String = ""
                Dim format As Object = Nothing


                ' Texte zusammenfügen und Format bestimmen
                For Each row As DataRow In textgroup.Value
                    Dim sprache As String = row("sprache").ToString()
                    Dim inhalt As String = If(IsDBNull(row("inhalt")), "", row("inhalt").ToString())

                    ' Within one group, a later row of the same language overwrites an earlier
                    ' one. Codes other than "de" and "gb" are ignored.
                    If sprache = "de" Then
                        textDe = inhalt
                    ElseIf sprache = "gb" Then
                        textGb = inhalt
                    End If

                    ' Format aus erster gültiger Zeile übernehmen
                    If format Is Nothing AndAlso Not String.IsNullOrEmpty(textgroup.Key) Then

                        Try
                            ' deserialisieren
                            format = JsonConvert.DeserializeObject(textgroup.Key)
                        Catch
                            format = New With {.x = 0, .y = 0}
                        End Try
                    End If
                Next

                ' Standard-Format falls keine gültige Daten vorhanden sind
                If format Is Nothing Then
                    format = New With {.x = 0, .y = 0}
                End If

                ' Eine Erklärung mit allen Texten erstellen
                erklarungen.Add(New With {
                 .text = New With {.lng_de = textDe, .lng_gb = textGb},        ' All texts of this format
                 .format = format                                              ' Format of this group
             })
            Next


            Return erklarungen

        Catch ex As Exception
            Return New List(Of Object)
        End Try
    End Function


#End Region

End Class
