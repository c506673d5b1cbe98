' Reads the SQLite tables ebene, datei, zentraltext, licens, kunde, selects, icon and text into
' DataTables or anonymous objects for the rest of Class_sqli. Every query goes through
' ExecuteQuery. Some queries pass a parameter dictionary and some write the id directly into the
' SQL text. Most getters that return a DataTable or DataRow turn an empty result or any exception
' into Nothing, so callers must test for Nothing rather than for zero rows. The private helpers
' and the list-returning method fall back to empty lists or default objects instead.
' GetKundenStrukturiert and GetDokumentDetailsFromDatabase combine several of these lookups into
' one result.
Imports System.Data.SQLite
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq

Partial Public Class Class_sqli
    ''' <summary>
    ''' The LEFT JOIN yields one row per linked kunde, or a single row with a DBNull kunde_id when
    ''' there are none. The flag values come from the first row only, while kunden_ids is gathered
    ''' from all rows without duplicates.
    ''' </summary>
    Private Function GetBerechtigungForEbene(ebeneId As Long) As Object
        Try
            Dim query As String = "SELECT b.*, bk.kunde_id FROM berechtigung b LEFT JOIN berechtigung_kunden bk ON b.berechtigung_id = bk.berechtigung_id WHERE b.ebene_id = @ebene_id"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@ebene_id", ebeneId}})

            ' No berechtigung row for this ebene gives the same default shape as the error path:
            ' id 0, both flags "false" and an empty id list. Callers can therefore read the
            ' members without checking for Nothing.
            If dt.Rows.Count = 0 Then Return New With {.berechtigung_id = 0, .BerechtigungErforderlich = "false", .BerechtigungTechnikerErforderlich = "false", .kunden_ids = New List(Of Long)()}

            Dim row As DataRow = dt.Rows(0)
            Dim kundenIds As New List(Of Long)()

            ' This skips DBNull ids produced by the LEFT JOIN when no kunde is linked. It keeps
            ' the first occurrence of each id, so rows for kunden 4, 4 and 9 give {4, 9}.
            For Each kundeRow As DataRow In dt.Rows
                If Not IsDBNull(kundeRow("kunde_id")) Then
                    Dim kundeId As Long = Convert.ToInt64(kundeRow("kunde_id"))
                    If Not kundenIds.Contains(kundeId) Then
                        kundenIds.Add(kundeId)
                    End If
                End If
            Next

            ' The flags are returned as strings, not Booleans: a stored value is passed through
            ' ToString, and DBNull becomes "false".
            Return New With {
            .berechtigung_id = Convert.ToInt64(row("berechtigung_id")),
            .BerechtigungErforderlich = If(IsDBNull(row("BerechtigungErforderlich")), "false", row("BerechtigungErforderlich").ToString()),
            .BerechtigungTechnikerErforderlich = If(IsDBNull(row("BerechtigungTechnikerErforderlich")), "false", row("BerechtigungTechnikerErforderlich").ToString()),
            .kunden_ids = kundenIds
        }
        Catch ex As Exception

            ' Any failure, including a DBNull berechtigung_id in Convert.ToInt64, returns the same
            ' default object as an empty result.
            Return New With {.berechtigung_id = 0, .BerechtigungErforderlich = "false", .BerechtigungTechnikerErforderlich = "false", .kunden_ids = New List(Of Long)()}
        End Try
    End Function

    ''' <summary>
    ''' Returns the ref_ebene_id values linked to an ebene in zuordnung_ebene_ebene, in query order.
    ''' A query failure or a DBNull id gives an empty list instead of an exception.
    ''' </summary>
    Private Function GetReferenzenForEbene(ebeneId As Long) As List(Of Long)
        Try
            Dim referenzen As New List(Of Long)()
            Dim query As String = "SELECT ref_ebene_id FROM zuordnung_ebene_ebene WHERE ebene_id = @ebene_id"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@ebene_id", ebeneId}})

            For Each row As DataRow In dt.Rows
                referenzen.Add(Convert.ToInt64(row("ref_ebene_id")))
            Next

            Return referenzen
        Catch ex As Exception

            Return New List(Of Long)()
        End Try
    End Function

    ''' <summary>
    ''' Returns every ebene_id that zuordnung_datei_ebene links to a datei.
    ''' GetDokumentDetailsFromDatabase uses the list as its ref member. Errors yield an empty list.
    ''' </summary>
    Private Function GetDokumentReferenzen(dateiId As Long) As List(Of Long)
        Try
            Dim referenzen As New List(Of Long)()
            Dim query As String = "SELECT ebene_id FROM zuordnung_datei_ebene WHERE datei_id = @datei_id"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@datei_id", dateiId}})

            For Each row As DataRow In dt.Rows
                referenzen.Add(Convert.ToInt64(row("ebene_id")))
            Next

            Return referenzen
        Catch ex As Exception

            Return New List(Of Long)()
        End Try
    End Function

    ''' <summary>
    ''' Builds one object per zentraltext_id linked to the ebene. The object holds a de and a gb
    ''' entry, and ref contains only the requested ebeneId.
    ''' </summary>
    Public Function GetZentraltexteFromDatabase(ebeneId As Long) As List(Of Object)
        Try
            Dim zentraltexte As New List(Of Object)()
            Dim query As String = "SELECT z.* FROM zentraltext z INNER JOIN zuordnung_zentraltext zz ON z.zentraltext_id = zz.zentraltext_id WHERE zz.ebene_id = @ebene_id"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@ebene_id", ebeneId}})

            ' Gruppen nach zentraltext_id
            Dim zentraltextGroups As New Dictionary(Of Long, List(Of DataRow))()

            ' The join can return several rows per text, one for each sprache, so rows are
            ' collected per id before an object is built.
            For Each row As DataRow In dt.Rows
                Dim zentraltextId As Long = Convert.ToInt64(row("zentraltext_id"))
                If Not zentraltextGroups.ContainsKey(zentraltextId) Then
                    zentraltextGroups(zentraltextId) = New List(Of DataRow)()
                End If
                zentraltextGroups(zentraltextId).Add(row)
            Next

            ' Für jede zentraltext_id einen Eintrag erstellen
            For Each groupKvp In zentraltextGroups
                ' Each group starts with empty de and gb contents. A language with no row
                ' therefore appears as an empty string rather than being left out.
                Dim zentraltextId As Long = groupKvp.Key
                Dim rows As List(Of DataRow) = groupKvp.Value

                Dim inhaltDe As String = ""
                Dim inhaltGb As String = ""

                ' Durchlaufe alle Zeilen mit derselben zentraltext_id
                For Each row As DataRow In rows
                    ' Only "de" and "gb" are stored, and any other sprache is ignored. If two rows
                    ' share a language, the later row overwrites the earlier one.
                    Dim sprache As String = row("sprache").ToString()
                    Dim inhalt As String = If(IsDBNull(row("inhalt")), "", row("inhalt").ToString())
                    Dim format As String = If(IsDBNull(row("format")), "", row("format").ToString())

                    If sprache = "de" Then
                        inhaltDe = inhalt
                    ElseIf sprache = "gb" Then
                        inhaltGb = inhalt
                    End If
                Next

                ' Erstelle den Eintrag mit den Inhalten je Sprache
                Dim inhaltDict = New With {
                .zentraltext_id = zentraltextId,
                .sprache = New With {
                    .de = New With {.inhalt = inhaltDe, .format = New With {.x = 10, .y = 10}},
                    .gb = New With {.inhalt = inhaltGb, .format = New With {.x = 10, .y = 10}}
                },
                .ref = New List(Of Long) From {ebeneId}
            }



                ' The format member is always the constant x = 10, y = 10 for both languages,
                ' whatever the row's format column holds.
                zentraltexte.Add(inhaltDict)
            Next

            Return zentraltexte
        Catch ex As Exception
            Return New List(Of Object)()
        End Try
    End Function
    ''' <summary>
    ''' Returns an anonymous object with id, dateiname, dateiart, size, name and ref for one datei.
    ''' It returns Nothing when the id has no row or any step throws.
    ''' </summary>
    Public Function GetDokumentDetailsFromDatabase(dokumentId As Long) As Object
        Try
            ' Hole die Dateiinformationen
            Dim dt As DataTable = ExecuteQuery("SELECT * FROM datei WHERE datei_id = @datei_id", New Dictionary(Of String, Object) From {{"@datei_id", dokumentId}})

            ' Only the first matching row is used. The description and the references are fetched
            ' only after a row is found.
            If dt.Rows.Count > 0 Then
                Dim row As DataRow = dt.Rows(0)
                ' The result of GetTextForReference becomes the object's name member unchanged.
                Dim description As Object = Me.GetTextForReference(dokumentId, "datei")

                ' Hole Referenzen für das Dokument
                Dim referenzen As List(Of Long) = GetDokumentReferenzen(dokumentId)

                ' Erstelle und gib das Objekt mit den erforderlichen Daten zurück
                Return New With {
                .id = Convert.ToInt64(row("datei_id")),
                .dateiname = If(IsDBNull(row("dateiname")), "", row("dateiname").ToString()),
                .dateiart = If(IsDBNull(row("dateiart")), "", row("dateiart").ToString()),
                .size = If(IsDBNull(row("size")), 0, Convert.ToInt32(row("size"))),
                .name = description,
                .ref = referenzen
            }
            End If
            Return Nothing
        Catch ex As Exception

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the licens rows joined with their kunde's name and kundennummer for one serial
    ''' number. Licences whose kunde_id has no kunde row are dropped by the INNER JOIN. The result
    ''' is Nothing when nothing matches.
    ''' </summary>
    Public Function GetKundenByLicense(serial As String) As DataTable
        Try
            Dim query As String = "SELECT
	licens.licens_id, 
	licens.serialnumber, 
	licens.admin, 
	licens.techniker, 
	licens.ausgabename, 
	licens.email, 
	licens.lastchange_licens, 
	kunde.name, 
	kunde.kundennummer
FROM
	licens
	INNER JOIN
	kunde
	ON 
		licens.kunde_id = kunde.kunde_id
            WHERE serialnumber = @serial"

            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@serial", serial}})
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns all licens columns for one kunde, or Nothing. GetKundenStrukturiert relies on that
    ''' Nothing to mean a kunde without licences.
    ''' </summary>
    Public Function GetLicensesByKunde(kunde_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * 
FROM
	licens
	
            WHERE kunde_id ='" & kunde_id & "'"

            ' No parameter dictionary is passed here, because kunde_id is already part of the
            ' query text as a quoted literal.
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every datei row, or Nothing when the table is empty.
    ''' </summary>
    Public Function GetDokumente() As DataTable
        Try
            Dim query As String = "SELECT * FROM datei"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a dictionary keyed by kunde_id. Each value holds name, kundennummer and a list of
    ''' licences taken from GetLicensesByKunde.
    ''' </summary>
    Public Function GetKundenStrukturiert() As Dictionary(Of Long, Strukturen.Daten_Kunden)
        ' The dictionary is declared outside the Try so the Catch can return whatever was
        ' collected before the failure.
        Dim kunden As New Dictionary(Of Long, Strukturen.Daten_Kunden)
        Try

            Dim query As String = "SELECT * FROM kunde"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows

                    Dim kunde As New Strukturen.Daten_Kunden
                    kunde.kunde_id = Convert.ToInt64(row("kunde_id"))
                    kunde.name = If(IsDBNull(row("name")), "", row("name").ToString())
                    kunde.kundennummer = If(IsDBNull(row("kundennummer")), "", row("kundennummer").ToString())
                    kunde.lizenzen = New List(Of Strukturen.Daten_licens)
                    ' This runs one licence query per kunde row, so N kunden cause N + 1 queries.
                    Dim all_licens As DataTable = GetLicensesByKunde(CLng(row("kunde_id")))
                    ' A kunde with no licences is added with an empty lizenzen list, and its
                    ' delete field is not assigned here.
                    If all_licens Is Nothing Then
                        kunden.Add(kunde.kunde_id, kunde)
                    Else
                        For Each row_licens As DataRow In all_licens.Rows
                            Dim lizenz As Strukturen.Daten_licens
                            lizenz = New Strukturen.Daten_licens
                            lizenz.licens_id = Convert.ToInt64(row_licens("licens_id"))
                            lizenz.serialnumber = If(IsDBNull(row_licens("serialnumber")), "", row_licens("serialnumber").ToString())
                            lizenz.admin = If(IsDBNull(row_licens("admin")), "false", row_licens("admin").ToString())
                            lizenz.techniker = If(IsDBNull(row_licens("techniker")), "false", row_licens("techniker").ToString())
                            lizenz.ausgabename = If(IsDBNull(row_licens("ausgabename")), "", row_licens("ausgabename").ToString())
                            lizenz.email = If(IsDBNull(row_licens("email")), "", row_licens("email").ToString())

                            ' The licence row's kunde_id matches the value used in the query, so
                            ' this reassignment keeps the same key. delete is set to False only on
                            ' this path.
                            kunde.kunde_id = Convert.ToInt64(row_licens("kunde_id"))
                            kunde.delete = False

                            kunde.lizenzen.Add(lizenz)
                        Next
                        ' Dictionary.Add throws on a repeated kunde_id. The Catch then returns the
                        ' entries added so far, without the duplicate and any later kunden.
                        kunden.Add(kunde.kunde_id, kunde)
                    End If

                Next
            End If
            Return kunden
        Catch ex As Exception
            ' Any error, including a DBNull kunde_id or licens_id, ends the loop early and returns
            ' a partial dictionary.
            Return kunden
        End Try
    End Function
    ''' <summary>
    ''' Returns the datei row for one id as a table, or Nothing if the id is unknown.
    ''' </summary>
    Public Function GetDokument(datei_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM datei WHERE datei_id='" & datei_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the datei rows linked to ebene_id and also to every ebene in hist. The join column
    ''' ebene_id shows which ebene each row came from.
    ''' </summary>
    Public Function GetDokumenteByEbene(ebene_id As Long, hist As List(Of Long)) As DataTable
        Try
            Dim txt As String = ""
            ' A Nothing hist is treated as empty, so only ebene_id itself is queried.
            If hist Is Nothing Then hist = New List(Of Long)
            For Each ebe As Long In hist
                If txt.Length > 0 Then
                    txt &= ","
                Else
                    txt = " OR ebene_id IN ("
                End If
                txt &= ebe.ToString
            Next
            ' For example, hist {3, 7} builds " OR ebene_id IN (3,7)", and an empty hist adds no
            ' clause at all.
            If txt.Length > 0 Then
                txt &= ")"
            End If

            ' A datei linked to several of the requested ebenen appears once per link, because the
            ' query has no DISTINCT.
            Dim query As String = "SELECT
	zuordnung_datei_ebene.ebene_id, 
	datei.datei_id, 
	datei.dateiname, 
	datei.dateiart, 
	datei.size, 
	datei.format, 
	datei.lastchange_datei, 
	datei.zeichnungsnummer, 
	datei.dateivorhanden
FROM
	zuordnung_datei_ebene
	INNER JOIN
	datei
	ON 
		zuordnung_datei_ebene.datei_id = datei.datei_id WHERE ebene_id = '" & ebene_id & "' " & txt
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the selects rows attached to an ebene through zuordnung_selects_ebene.ref_ebene_id,
    ''' each with that ref_ebene_id, or Nothing.
    ''' </summary>
    Public Function GetSelectsByEbene(ebene_id As Long) As DataTable
        Try
            Dim query As String = "SELECT
	zuordnung_selects_ebene.ref_ebene_id, 
	selects.*
FROM
	zuordnung_selects_ebene
	INNER JOIN
	selects
	ON 
		zuordnung_selects_ebene.selects_id = selects.selects_id
WHERE
	zuordnung_selects_ebene.ref_ebene_id =  '" & ebene_id & "'"

            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the selects_content rows of one select, or Nothing. Each row's id can be passed on
    ''' to GetSelectsInhaltDateien.
    ''' </summary>
    Public Function GetSelectsInhalt(select_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM selects_content WHERE	selects_id =  '" & select_id & "'"

            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the datei links of one selects_content row, or Nothing when none exist.
    ''' </summary>
    Public Function GetSelectsInhaltDateien(selects_content_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM zuordnung_datei_selects_content WHERE selects_content_id =  '" & selects_content_id & "'"

            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the same joined rows that GetZentraltexteFromDatabase regroups, but ungrouped and
    ''' raw, with one row per sprache, or Nothing.
    ''' </summary>
    Public Function GetZentraltexteByEbene(ebene_id As Long) As DataTable
        Try
            Dim query As String = "SELECT zentraltext.* FROM zentraltext INNER JOIN zuordnung_zentraltext ON zentraltext.zentraltext_id = zuordnung_zentraltext.zentraltext_id WHERE zuordnung_zentraltext.ebene_id = @ebene_id"

            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@ebene_id", ebene_id}})
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all icon rows, or Nothing for an empty table.
    ''' </summary>
    Public Function GetIcons() As DataTable
        Try
            Dim query As String = "SELECT * FROM icon"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the first icon row for the id rather than a table, or Nothing.
    ''' </summary>
    Public Function GetIcon(icon_id As Long) As DataRow
        Try
            Dim query As String = "SELECT * FROM icon WHERE icon_id = '" & icon_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the text rows matching art, sprache and ref_id, or Nothing.
    ''' </summary>
    Public Function GetTexte(sprache As String, refid As Long, art As String) As DataTable
        Try
            ' art and sprache are bound as parameters, while refid is written into the SQL as a
            ' quoted literal.
            Dim query As String = "SELECT * FROM text WHERE art = @art AND sprache = @sprache AND ref_id='" & refid & "'"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@art", art}, {"@sprache", sprache}})
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the zuordnung_datei_ebene rows for an ebene, meaning which datei entries it links,
    ''' or Nothing.
    ''' </summary>
    Public Function GetDateiRefs(ebene_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM zuordnung_datei_ebene WHERE ebene_id='" & ebene_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' This is the inverse of GetDateiRefs. It returns the link rows for one datei, meaning which
    ''' ebenen reference it, or Nothing.
    ''' </summary>
    Public Function GetDateiRefs_reverse(datei_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM zuordnung_datei_ebene WHERE datei_id='" & datei_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the zuordnung_ebene_ebene rows whose ebene_id matches, or Nothing.
    ''' GetReferenzenForEbene reads the same rows but returns only the ids.
    ''' </summary>
    Public Function GetEbeneRefs(ebene_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM zuordnung_ebene_ebene WHERE ebene_id='" & ebene_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This is the inverse lookup. It finds the rows whose ref_ebene_id is the given id, meaning
    ''' the ebenen that point to it, or returns Nothing.
    ''' </summary>
    Public Function GetEbeneRefsReverse(ref_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM zuordnung_ebene_ebene WHERE ref_ebene_id='" & ref_id & "'"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every ebene row, or Nothing for an empty table.
    ''' </summary>
    Public Function GetEbenen() As DataTable
        Try
            Dim query As String = "SELECT * FROM ebene"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every zentraltext row with all languages, or Nothing.
    ''' </summary>
    Public Function GetZentraltexte() As DataTable
        Try
            Dim query As String = "SELECT * FROM zentraltext"
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The parameter has no declared type, so it is an Object and is passed as-is into the
    ''' parameter dictionary.
    ''' </summary>
    Public Function GetZentraltext(zentraltext_id) As DataTable
        Try
            Dim query As String = "SELECT * FROM zentraltext WHERE zentraltext_id = @zentraltext_id"
            Dim dt As DataTable = ExecuteQuery(query, New Dictionary(Of String, Object) From {{"@zentraltext_id", zentraltext_id}})
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every kunde row, or Nothing. Unlike GetKundenStrukturiert, it loads no licences.
    ''' </summary>
    Public Function GetKunden() As DataTable
        Try
            Dim query As String = "SELECT * FROM kunde "
            Dim dt As DataTable = ExecuteQuery(query)
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
