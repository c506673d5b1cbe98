' Writes rows into several SQLite tables with parameterized INSERT and UPDATE statements, as one
' part of Class_sqli. Each method builds a dictionary keyed by the @-prefixed placeholders of its
' SQL text and hands both to the class's ExecuteNonQuery. Nothing strings and nullables without a
' value become DBNull.Value, so the column receives SQL NULL. Update methods turn the affected-row
' count into a Boolean. Insert methods follow their statement with ExecuteScalar on
' last_insert_rowid() and return that rowid as the new key.
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.Web

Partial Public Class Class_sqli
    ''' <summary>
    ''' Overwrites licens_id, json and lastchange_changelog of the changelog row chosen by
    ''' changelog_id, returning False when no row has that id.
    ''' </summary>
    Public Function UpdateChangelog(changelog_id As Long, licens_id As Long?, json As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE changelog SET licens_id = @licens_id, json = @json, lastchange_changelog = @lastchange WHERE changelog_id = @changelog_id"
        ' Keys must match the placeholders in sql exactly, prefix included. licens_id Nothing
        ' becomes DBNull, clearing the column. A value such as 42 is boxed to Object so that the
        ' If operator has one result type that it shares with DBNull.Value.
        Dim param As New Dictionary(Of String, Object) From {
            {"@changelog_id", changelog_id},
            {"@licens_id", If(licens_id.HasValue, CType(licens_id.Value, Object), DBNull.Value)},
            {"@json", If(json, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        ' The affected-row count is 1 for an existing changelog_id and 0 for an unknown one, so ">
        ' 0" yields True or False accordingly.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' Every listed column is replaced, so passing Nothing for dateiname writes NULL rather than
    ''' keeping the old name. An empty string is stored as empty text, not as NULL.
    ''' </summary>
    Public Function UpdateDatei(datei_id As Long, dateiname As String, dateiart As String, size As Double?, format As String, zeichnungsnummer As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE datei SET dateiname = @dateiname, dateiart = @dateiart, size = @size, format = @format, zeichnungsnummer = @zeichnungsnummer, lastchange_datei = @lastchange WHERE datei_id = @datei_id"
        ' size comes in as Double? here, while the icon methods take it as Integer?. Either way an
        ' absent size is stored as NULL.
        Dim param As New Dictionary(Of String, Object) From {
            {"@datei_id", datei_id},
            {"@dateiname", If(dateiname, DBNull.Value)},
            {"@dateiart", If(dateiart, DBNull.Value)},
            {"@size", If(size.HasValue, CType(size.Value, Object), DBNull.Value)},
            {"@format", If(format, DBNull.Value)},
            {"@zeichnungsnummer", If(zeichnungsnummer, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        ' Returns False when no datei row has datei_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' The INSERT names no lastchange column, unlike UpdateHinweis, so that column gets whatever
    ''' the table supplies for it.
    ''' </summary>
    Public Function InsertHinweis(gueltig_ab As DateTime?, text_de As String, text_gb As String) As Long
        Dim sql As String = "INSERT INTO hinweis (gueltig_ab, text_de, text_gb) VALUES (@gueltig_ab, @text_de, @text_gb)"
        Dim param As New Dictionary(Of String, Object) From {
            {"@gueltig_ab", If(gueltig_ab.HasValue, CType(gueltig_ab.Value, Object), DBNull.Value)},
            {"@text_de", If(text_de, DBNull.Value)},
            {"@text_gb", If(text_gb, DBNull.Value)}
        }
        Me.ExecuteNonQuery(sql, param)
        ' SQLite reports last_insert_rowid() per connection. The value belongs to this insert when
        ' ExecuteNonQuery and ExecuteScalar share a connection and no other insert runs between
        ' them. Example: a new row with rowid 12 comes back as Int64 12, and CLng returns 12.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' A gueltig_ab without a value clears the stored date to NULL, and text_de and text_gb follow
    ''' the same Nothing-to-NULL rule.
    ''' </summary>
    Public Function UpdateHinweis(hinweis_id As Long, gueltig_ab As DateTime?, text_de As String, text_gb As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE hinweis SET gueltig_ab = @gueltig_ab, text_de = @text_de, text_gb = @text_gb, lastchange_hinweis = @lastchange WHERE hinweis_id = @hinweis_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@hinweis_id", hinweis_id},
            {"@gueltig_ab", If(gueltig_ab.HasValue, CType(gueltig_ab.Value, Object), DBNull.Value)},
            {"@text_de", If(text_de, DBNull.Value)},
            {"@text_gb", If(text_gb, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' hinweis_id and license_id are plain Longs with no NULL mapping, so every hinweis_ok row is
    ''' written with both links set.
    ''' </summary>
    Public Function InsertHinweisOk(hinweis_id As Long, license_id As Long, datetime As DateTime?, lastchange As DateTime) As Long
        Dim sql As String = "INSERT INTO hinweis_ok (hinweis_id, license_id, datetime, lastchange_hinweis_ok) VALUES (@hinweis_id, @license_id, @datetime, @lastchange)"
        ' A missing datetime is not stored as NULL. It falls back to Now, the local clock when the
        ' dictionary is built, so the row always carries a time. Both branches are DateTime, so no
        ' Object cast is needed.
        Dim param As New Dictionary(Of String, Object) From {
            {"@hinweis_id", hinweis_id},
            {"@license_id", license_id},
            {"@datetime", If(datetime.HasValue, datetime.Value, Now)},
            {"@lastchange", lastchange}
        }
        Me.ExecuteNonQuery(sql, param)
        ' Returns the rowid of the new hinweis_ok row, under the same same-connection condition as
        ' InsertHinweis.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' Uses the same fallback as the insert: passing Nothing for datetime overwrites the stored
    ''' time with the current local time instead of keeping the previous value.
    ''' </summary>
    Public Function UpdateHinweisOk(hinweis_ok_id As Long, hinweis_id As Long, license_id As Long, datetime As DateTime?, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE hinweis_ok SET hinweis_id = @hinweis_id, license_id = @license_id, datetime = @datetime, lastchange_hinweis_ok = @lastchange WHERE hinweis_ok_id = @hinweis_ok_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@hinweis_ok_id", hinweis_ok_id},
            {"@hinweis_id", hinweis_id},
            {"@license_id", license_id},
            {"@datetime", If(datetime.HasValue, datetime.Value, Now)},
            {"@lastchange", lastchange}
        }
        ' Returns False when no hinweis_ok row has hinweis_ok_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' dateivorhanden defaults to DateTime.Now when absent, while a missing size is stored as NULL.
    ''' Example: size Nothing with dateivorhanden Nothing stores NULL and the current time.
    ''' </summary>
    Public Function InsertIcon(dateiname As String, dateiart As String, size As Integer?, dateivorhanden As DateTime?, lastchange As DateTime) As Long
        Dim sql As String = "INSERT INTO icon (dateiname, dateiart, size, dateivorhanden, lastchange_icon) VALUES (@dateiname, @dateiart, @size, @dateivorhanden, @lastchange)"
        Dim param As New Dictionary(Of String, Object) From {
            {"@dateiname", If(dateiname, DBNull.Value)},
            {"@dateiart", If(dateiart, DBNull.Value)},
            {"@size", If(size.HasValue, CType(size.Value, Object), DBNull.Value)},
            {"@dateivorhanden", If(dateivorhanden.HasValue, dateivorhanden.Value, DateTime.Now)},
            {"@lastchange", lastchange}
        }
        Me.ExecuteNonQuery(sql, param)
        ' Returns the rowid that SQLite assigned to the new icon row.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' As in InsertIcon, a missing dateivorhanden is replaced by the current time, so an update
    ''' without it refreshes that column rather than preserving it.
    ''' </summary>
    Public Function UpdateIcon(icon_id As Long, dateiname As String, dateiart As String, size As Integer?, dateivorhanden As DateTime?, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE icon SET dateiname = @dateiname, dateiart = @dateiart, size = @size, dateivorhanden = @dateivorhanden, lastchange_icon = @lastchange WHERE icon_id = @icon_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@icon_id", icon_id},
            {"@dateiname", If(dateiname, DBNull.Value)},
            {"@dateiart", If(dateiart, DBNull.Value)},
            {"@size", If(size.HasValue, CType(size.Value, Object), DBNull.Value)},
            {"@dateivorhanden", If(dateivorhanden.HasValue, dateivorhanden.Value, DateTime.Now)},
            {"@lastchange", lastchange}
        }
        ' Returns False when no icon row has icon_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function

    ''' <summary>
    ''' Replaces name and kundennummer of the kunde row with kunde_id. Nothing for either writes
    ''' NULL, and an unmatched kunde_id returns False.
    ''' </summary>
    Public Function UpdateKunde(kunde_id As Long, name As String, kundennummer As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE kunde SET name = @name, kundennummer = @kundennummer, lastchange_kunde = @lastchange WHERE kunde_id = @kunde_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@kunde_id", kunde_id},
            {"@name", If(name, DBNull.Value)},
            {"@kundennummer", If(kundennummer, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function


    ''' <summary>
    ''' kunde_id arrives as Integer? although the other keys here are Long. An absent kunde_id
    ''' stores NULL, leaving the row without a customer link. date_lastseen likewise becomes NULL
    ''' when absent, with no fallback to the current time.
    ''' </summary>
    Public Function InsertLicens(kunde_id As Integer?, serialnumber As String, admin As String, techniker As String, ausgabename As String, email As String, date_lastseen As DateTime?, lastchange As DateTime) As Long
        Dim sql As String = "INSERT INTO licens (kunde_id, serialnumber, admin, techniker, ausgabename, email, date_lastseen, lastchange_licens) VALUES (@kunde_id, @serialnumber, @admin, @techniker, @ausgabename, @email, @date_lastseen, @lastchange)"
        Dim param As New Dictionary(Of String, Object) From {
            {"@kunde_id", If(kunde_id.HasValue, CType(kunde_id.Value, Object), DBNull.Value)},
            {"@serialnumber", If(serialnumber, DBNull.Value)},
            {"@admin", If(admin, DBNull.Value)},
            {"@techniker", If(techniker, DBNull.Value)},
            {"@ausgabename", If(ausgabename, DBNull.Value)},
            {"@email", If(email, DBNull.Value)},
            {"@date_lastseen", If(date_lastseen.HasValue, CType(date_lastseen.Value, Object), DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Me.ExecuteNonQuery(sql, param)
        ' The new licens key is the rowid that SQLite reports for this connection's latest insert.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' Every column is rewritten from the arguments, so a caller changing one field must pass the
    ''' current values of the others, or those columns become NULL.
    ''' </summary>
    Public Function UpdateLicens(licens_id As Long, kunde_id As Integer?, serialnumber As String, admin As String, techniker As String, ausgabename As String, email As String, date_lastseen As DateTime?, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE licens SET kunde_id = @kunde_id, serialnumber = @serialnumber, admin = @admin, techniker = @techniker, ausgabename = @ausgabename, email = @email, date_lastseen = @date_lastseen, lastchange_licens = @lastchange  WHERE licens_id = @licens_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@licens_id", licens_id},
            {"@kunde_id", If(kunde_id.HasValue, CType(kunde_id.Value, Object), DBNull.Value)},
            {"@serialnumber", If(serialnumber, DBNull.Value)},
            {"@admin", If(admin, DBNull.Value)},
            {"@techniker", If(techniker, DBNull.Value)},
            {"@ausgabename", If(ausgabename, DBNull.Value)},
            {"@email", If(email, DBNull.Value)},
            {"@date_lastseen", If(date_lastseen.HasValue, CType(date_lastseen.Value, Object), DBNull.Value)},
            {"@lastchange", lastchange}
        }
        ' Returns False when no licens row has licens_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' Every data argument is optional. Each Integer? without a value is stored as NULL, and
    ''' internebezeichnung follows the Nothing-to-NULL string rule. Example: x = 10 with y = Nothing
    ''' stores 10 in x and NULL in y.
    ''' </summary>
    Public Function InsertSelect(x As Integer?, y As Integer?, alpha As Integer?, r As Integer?, g As Integer?, b As Integer?, icon_id As Integer?, ebene_alpha As Integer?, ebene_r As Integer?, ebene_g As Integer?, ebene_b As Integer?, internebezeichnung As String, lastchange As DateTime) As Long
        Dim sql As String = "INSERT INTO selects (x, y, alpha, r, g, b, icon_id, ebene_alpha, ebene_r, ebene_g, ebene_b, internebezeichnung, lastchange_selects) VALUES (@x, @y, @alpha, @r, @g, @b, @icon_id, @ebene_alpha, @ebene_r, @ebene_g, @ebene_b, @internebezeichnung, @lastchange)"
        Dim param As New Dictionary(Of String, Object) From {
            {"@x", If(x.HasValue, CType(x.Value, Object), DBNull.Value)},
            {"@y", If(y.HasValue, CType(y.Value, Object), DBNull.Value)},
            {"@alpha", If(alpha.HasValue, CType(alpha.Value, Object), DBNull.Value)},
            {"@r", If(r.HasValue, CType(r.Value, Object), DBNull.Value)},
            {"@g", If(g.HasValue, CType(g.Value, Object), DBNull.Value)},
            {"@b", If(b.HasValue, CType(b.Value, Object), DBNull.Value)},
            {"@icon_id", If(icon_id.HasValue, CType(icon_id.Value, Object), DBNull.Value)},
            {"@ebene_alpha", If(ebene_alpha.HasValue, CType(ebene_alpha.Value, Object), DBNull.Value)},
            {"@ebene_r", If(ebene_r.HasValue, CType(ebene_r.Value, Object), DBNull.Value)},
            {"@ebene_g", If(ebene_g.HasValue, CType(ebene_g.Value, Object), DBNull.Value)},
            {"@ebene_b", If(ebene_b.HasValue, CType(ebene_b.Value, Object), DBNull.Value)},
            {"@internebezeichnung", If(internebezeichnung, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Me.ExecuteNonQuery(sql, param)
        ' Returns the rowid of the new selects row.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' It overwrites all thirteen columns on each call.
    ''' </summary>
    Public Function UpdateSelect(selects_id As Long, x As Integer?, y As Integer?, alpha As Integer?, r As Integer?, g As Integer?, b As Integer?, icon_id As Integer?, ebene_alpha As Integer?, ebene_r As Integer?, ebene_g As Integer?, ebene_b As Integer?, internebezeichnung As String, lastchange As DateTime) As Boolean
        ' Entries are added one by one after selects_id. Dictionary.Add throws ArgumentException
        ' on a repeated key, so each placeholder may be added only once, and every placeholder in
        ' sql needs an entry.
        Dim sql As String = "UPDATE selects SET x = @x, y = @y, alpha = @alpha, r = @r, g = @g, b = @b, icon_id = @icon_id, ebene_alpha = @ebene_alpha, ebene_r = @ebene_r, ebene_g = @ebene_g, ebene_b = @ebene_b, internebezeichnung = @internebezeichnung, lastchange_selects = @lastchange WHERE selects_id = @selects_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@selects_id", selects_id}
        }
        param.Add("@x", If(x.HasValue, CType(x.Value, Object), DBNull.Value))
        param.Add("@y", If(y.HasValue, CType(y.Value, Object), DBNull.Value))
        param.Add("@alpha", If(alpha.HasValue, CType(alpha.Value, Object), DBNull.Value))
        param.Add("@r", If(r.HasValue, CType(r.Value, Object), DBNull.Value))
        param.Add("@g", If(g.HasValue, CType(g.Value, Object), DBNull.Value))
        param.Add("@b", If(b.HasValue, CType(b.Value, Object), DBNull.Value))
        param.Add("@icon_id", If(icon_id.HasValue, CType(icon_id.Value, Object), DBNull.Value))
        param.Add("@ebene_alpha", If(ebene_alpha.HasValue, CType(ebene_alpha.Value, Object), DBNull.Value))
        param.Add("@ebene_r", If(ebene_r.HasValue, CType(ebene_r.Value, Object), DBNull.Value))
        param.Add("@ebene_g", If(ebene_g.HasValue, CType(ebene_g.Value, Object), DBNull.Value))
        param.Add("@ebene_b", If(ebene_b.HasValue, CType(ebene_b.Value, Object), DBNull.Value))
        param.Add("@internebezeichnung", If(internebezeichnung, DBNull.Value))
        param.Add("@lastchange", lastchange)
        ' Returns False when no selects row has selects_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' A missing selects_id stores NULL, producing a selects_content row that is attached to no
    ''' selects row.
    ''' </summary>
    Public Function InsertSelectsContent(selects_id As Long?, name As String, lastchange As DateTime) As Long
        Dim sql As String = "INSERT INTO selects_content (selects_id, name, lastchange_selects_content) VALUES (@selects_id, @name, @lastchange)"
        Dim param As New Dictionary(Of String, Object) From {
            {"@selects_id", If(selects_id.HasValue, CType(selects_id.Value, Object), DBNull.Value)},
            {"@name", If(name, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Me.ExecuteNonQuery(sql, param)
        ' Returns the rowid of the new selects_content row.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function

    ''' <summary>
    ''' Can move a content row to another selects_id, or detach it by passing Nothing. The name is
    ''' overwritten at the same time.
    ''' </summary>
    Public Function UpdateSelectsContent(selects_content_id As Long, selects_id As Long?, name As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE selects_content SET selects_id = @selects_id, name = @name, lastchange_selects_content = @lastchange WHERE selects_content_id = @selects_content_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@selects_content_id", selects_content_id},
            {"@selects_id", If(selects_id.HasValue, CType(selects_id.Value, Object), DBNull.Value)},
            {"@name", If(name, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' A ref_id without a value writes NULL. The four strings map Nothing to NULL and keep empty
    ''' strings as they are.
    ''' </summary>
    Public Function UpdateText(text_id As Long, inhalt As String, format As String, art As String, sprache As String, ref_id As Long?, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE text SET inhalt = @inhalt, format = @format, art = @art, sprache = @sprache, ref_id = @ref_id, lastchange_text = @lastchange WHERE text_id = @text_id"
        Dim param As New Dictionary(Of String, Object) From {
            {"@text_id", text_id},
            {"@inhalt", If(inhalt, DBNull.Value)},
            {"@format", If(format, DBNull.Value)},
            {"@art", If(art, DBNull.Value)},
            {"@sprache", If(sprache, DBNull.Value)},
            {"@ref_id", If(ref_id.HasValue, CType(ref_id.Value, Object), DBNull.Value)},
            {"@lastchange", lastchange}
        }
        ' Returns False when no text row has text_id.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
    ''' <summary>
    ''' Like InsertHinweis, this insert writes no lastchange column.
    ''' </summary>
    Public Function InsertZentraltext(sprache As String, inhalt As String, format As String) As Long
        Dim sql As String = "INSERT INTO zentraltext (sprache, inhalt, format) VALUES (@sprache, @inhalt, @format)"
        ' sprache goes in as given, without the Nothing-to-DBNull mapping applied to inhalt and
        ' format.
        Dim param As New Dictionary(Of String, Object) From {
            {"@sprache", sprache},
            {"@inhalt", If(inhalt, DBNull.Value)},
            {"@format", If(format, DBNull.Value)}
        }
        Me.ExecuteNonQuery(sql, param)
        ' Returns the rowid of the new zentraltext row.
        Return CLng(Me.ExecuteScalar("SELECT last_insert_rowid()", Nothing))
    End Function
    ''' <summary>
    ''' Rewrites sprache, inhalt, format and the lastchange_zentraltext timestamp of one zentraltext
    ''' row.
    ''' </summary>
    Public Function UpdateZentraltext(zentraltext_id As Long, sprache As String, inhalt As String, format As String, lastchange As DateTime) As Boolean
        Dim sql As String = "UPDATE zentraltext SET sprache = @sprache, inhalt = @inhalt, format = @format, lastchange_zentraltext = @lastchange WHERE zentraltext_id = @zentraltext_id"
        ' As in the insert, sprache is passed as given, while inhalt and format map Nothing to
        ' DBNull.
        Dim param As New Dictionary(Of String, Object) From {
            {"@zentraltext_id", zentraltext_id},
            {"@sprache", sprache},
            {"@inhalt", If(inhalt, DBNull.Value)},
            {"@format", If(format, DBNull.Value)},
            {"@lastchange", lastchange}
        }
        ' Returns True only when a row with zentraltext_id existed and was changed.
        Return Me.ExecuteNonQuery(sql, param) > 0
    End Function
End Class
