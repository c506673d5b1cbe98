' Builds ebene records for Class_sqli out of several SQLite tables, and wraps database lookups so
' they can fall back to an online API. getEinzelebene reads the ebene row, its German and English
' name and text rows, its central texts, its references and its rights, which are a berechtigung
' row followed by customer ids keyed by that row's id. getEinzelebene_mini stops after the
' references. GetEbeneButtons and its mini variant turn every row from GetEbeneRefsReverse into
' one such record. DatabaseApiWrapper asks the local database first and calls the untyped API
' object only when that lookup is empty or throws and the wrapper was found reachable at
' construction.
Imports System.Data.SQLite
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Class_sqli

    ''' <summary>
    ''' Returns Nothing, never an empty table, both when the ebene has no berechtigung rows and when
    ''' the query throws, so callers test only for Nothing.
    ''' </summary>
    Public Function GetBerechtigungen(ByVal ebene_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM berechtigung WHERE ebene_id='" & ebene_id & "'"
            Dim result As DataTable = ExecuteQuery(query, Nothing)
            If result.Rows.Count > 0 Then
                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Nothing-on-empty-or-error rule as GetBerechtigungen. getEinzelebene calls
    ''' it even when no berechtigung row was found, passing whatever default rechte.berechtigung_id
    ''' holds.
    ''' </summary>
    Public Function GetBerechtigungenKunden(ByVal berechtigung_id As Long) As DataTable
        Try
            Dim query As String = "SELECT * FROM berechtigung_kunden WHERE berechtigung_id='" & berechtigung_id & "'"
            Dim result As DataTable = ExecuteQuery(query, Nothing)
            If result.Rows.Count > 0 Then
                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' MAX over an empty table yields NULL, which arrives as DBNull. Both that case and any error
    ''' map to DateTime.MinValue, and GetLastUpdate treats that sentinel as meaning there is no
    ''' local data.
    ''' </summary>
    Public Function GetLastSyncTime() As DateTime
        Try
            Dim result As Object = ExecuteScalar("SELECT MAX(lastchange_ebene) FROM ebene", Nothing)

            If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                Return Convert.ToDateTime(result)
            Else
                Return DateTime.MinValue  ' Keine Einträge in der DB
            End If
        Catch ex As Exception
            Return DateTime.MinValue  ' Im Fehlerfall
        End Try
    End Function

    ''' <summary>
    ''' Always returns a record. For an id of zero or less, or an id with no ebene row, name, format
    ''' and ebene are left untouched, but ebenentexte, ref and rechte are still queried with the
    ''' passed id.
    ''' </summary>
    Public Function getEinzelebene(ebene_id As Long) As Strukturen.Daten_eintraege
        Dim self_return As New Strukturen.Daten_eintraege
        self_return.id = ebene_id

        If ebene_id > 0 Then
            ' Only the first matching row is used, and FirstOrDefault yields Nothing when there is
            ' none.
            Dim eb As DataRow = GetEbene(ebene_id).Rows.Cast(Of DataRow)().FirstOrDefault()
            If Not IsNothing(eb) Then
                self_return.id = Convert.ToInt64(eb("ebene_id"))

                ' Rows(0) on each of the six lookups requires name, text1 and text2 rows in both
                ' "de" and "gb". A missing one throws, and with no Try here the exception reaches
                ' the caller, for example the loop in GetEbeneButtons.
                Dim txt_lng_de As DataRow = GetTexte("de", self_return.id, "ebene_name").Rows(0)
                Dim txt_lng_gb As DataRow = GetTexte("gb", self_return.id, "ebene_name").Rows(0)
                Dim txt_lng_de_text1 As DataRow = GetTexte("de", self_return.id, "ebene_text1").Rows(0)
                Dim txt_lng_gb_text1 As DataRow = GetTexte("gb", self_return.id, "ebene_text1").Rows(0)
                Dim txt_lng_de_text2 As DataRow = GetTexte("de", self_return.id, "ebene_text2").Rows(0)
                Dim txt_lng_gb_text2 As DataRow = GetTexte("gb", self_return.id, "ebene_text2").Rows(0)

                ' The name takes the raw inhalt values without ToString, unlike text1 and text2
                ' below.
                self_return.name = New Strukturen.Daten_text With {.lng_de = txt_lng_de("inhalt"), .lng_gb = txt_lng_gb("inhalt")}

                self_return.format.icon = eb("icon_id")
                self_return.format.internebezeichnung = eb("internebezeichnung").ToString
                self_return.format.alpha = Convert.ToInt16(eb("alpha"))
                self_return.format.r = Convert.ToInt16(eb("r"))
                self_return.format.g = Convert.ToInt16(eb("g"))
                self_return.format.b = Convert.ToInt16(eb("b"))

                ' The layout of text1 comes only from the German row's format JSON; the English
                ' row supplies just its inhalt.
                self_return.format.text1 = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(txt_lng_de_text1("format").ToString)
                self_return.format.text1.text = New Strukturen.Daten_text With {.lng_de = txt_lng_de_text1("inhalt").ToString, .lng_gb = txt_lng_gb_text1("inhalt").ToString}

                self_return.format.text2 = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(txt_lng_de_text2("format").ToString)
                self_return.format.text2.text = New Strukturen.Daten_text With {.lng_de = txt_lng_de_text2("inhalt").ToString, .lng_gb = txt_lng_gb_text2("inhalt").ToString}

                ' The four ebene colour columns are optional as a group. ebene is set only when
                ' all four are non-null, so if even one is DBNull the field keeps its initial
                ' value.
                Dim ebene_alpha As Object = eb("ebene_alpha")
                Dim ebene_r As Object = eb("ebene_r")
                Dim ebene_g As Object = eb("ebene_g")
                Dim ebene_b As Object = eb("ebene_b")
                If Not IsDBNull(ebene_alpha) AndAlso Not IsDBNull(ebene_r) AndAlso Not IsDBNull(ebene_g) AndAlso
                   Not IsDBNull(ebene_b) Then
                    self_return.ebene = New Strukturen.Daten_ebene With {
                        .alpha = Convert.ToInt16(ebene_alpha),
                        .r = Convert.ToInt16(ebene_r),
                        .g = Convert.ToInt16(ebene_g),
                        .b = Convert.ToInt16(ebene_b)
                    }
                End If

            End If
        End If

        ' Central texts use the text key "ebene". Each German row yields one Daten_textformat,
        ' with its layout taken from that row's format JSON.
        self_return.ebenentexte = New List(Of Strukturen.Daten_textformat)
        Dim zentraltxt As DataTable = GetTexte("de", self_return.id, "ebene")
        Dim zentraltxt_gb As DataTable = GetTexte("gb", self_return.id, "ebene")

        ' i indexes the English table in step with the German rows.
        Dim i As Int16 = 0
        If Not IsNothing(zentraltxt) Then
            For Each txt As Object In zentraltxt.Rows
                Dim zentraltxt_row As Strukturen.Daten_textformat = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(txt("format").ToString)
                ' German and English rows are paired by position, so both queries must return
                ' their rows in the same order. A German row without an English one at its
                ' position gets an empty English text.
                zentraltxt_row.text = New Strukturen.Daten_text With {.lng_de = txt("inhalt").ToString,
                    .lng_gb = If(zentraltxt_gb IsNot Nothing AndAlso i < zentraltxt_gb.Rows.Count, zentraltxt_gb.Rows(i)("inhalt").ToString, "")}
                i = i + 1
                self_return.ebenentexte.Add(zentraltxt_row)
            Next
        End If

        ' ref collects the ref_ebene_id of each reference row. It stays an empty list when
        ' GetEbeneRefs returns Nothing.
        self_return.ref = New List(Of Long)
        Dim ebene_refs As DataTable = GetEbeneRefs(self_return.id)
        If Not IsNothing(ebene_refs) Then
            For Each ebene As Object In ebene_refs.Rows
                self_return.ref.Add(Convert.ToInt64(ebene("ref_ebene_id")))
            Next
        End If

        ' Only the first berechtigung row is read, and any further rows are ignored. Both
        ' Erforderlich flags are stored as their text form.
        Dim rechte As New Strukturen.Daten_Rechte
        Dim get_berechtigung As DataTable = GetBerechtigungen(self_return.id)
        If Not IsNothing(get_berechtigung) Then
            rechte.berechtigung_id = get_berechtigung.Rows(0)("berechtigung_id")
            rechte.BerechtigungErforderlich = get_berechtigung.Rows(0)("BerechtigungErforderlich").ToString
            rechte.BerechtigungTechnikerErforderlich = get_berechtigung.Rows(0)("BerechtigungTechnikerErforderlich").ToString
        End If

        ' The customer lookup runs whether or not a berechtigung row existed. kunden_ids is always
        ' a list, empty when no customer rows come back.
        Dim get_berechtigungen_kunden As DataTable = GetBerechtigungenKunden(rechte.berechtigung_id)
        rechte.kunden_ids = New List(Of Long)
        If Not IsNothing(get_berechtigungen_kunden) Then
            For Each kunde As Object In get_berechtigungen_kunden.Rows
                rechte.kunden_ids.Add(Convert.ToInt64(kunde("kunde_id")))
            Next
        End If

        self_return.rechte = rechte
        Return self_return
    End Function

    ''' <summary>
    ''' Same as getEinzelebene but without central texts and rights, so ebenentexte and rechte
    ''' keep their initial values.
    ''' </summary>
    Public Function getEinzelebene_mini(ebene_id As Long) As Strukturen.Daten_eintraege
        Dim self_return As New Strukturen.Daten_eintraege
        self_return.id = ebene_id

        ' This header block mirrors getEinzelebene step for step, including the Rows(0)
        ' requirement for all six text rows, so a change to either block must be made in both.
        If ebene_id > 0 Then
            Dim eb As DataRow = GetEbene(ebene_id).Rows.Cast(Of DataRow)().FirstOrDefault()
            If Not IsNothing(eb) Then
                self_return.id = Convert.ToInt64(eb("ebene_id"))

                Dim txt_lng_de As DataRow = GetTexte("de", self_return.id, "ebene_name").Rows(0)
                Dim txt_lng_gb As DataRow = GetTexte("gb", self_return.id, "ebene_name").Rows(0)
                Dim txt_lng_de_text1 As DataRow = GetTexte("de", self_return.id, "ebene_text1").Rows(0)
                Dim txt_lng_gb_text1 As DataRow = GetTexte("gb", self_return.id, "ebene_text1").Rows(0)
                Dim txt_lng_de_text2 As DataRow = GetTexte("de", self_return.id, "ebene_text2").Rows(0)
                Dim txt_lng_gb_text2 As DataRow = GetTexte("gb", self_return.id, "ebene_text2").Rows(0)

                self_return.name = New Strukturen.Daten_text With {.lng_de = txt_lng_de("inhalt"), .lng_gb = txt_lng_gb("inhalt")}

                self_return.format.icon = eb("icon_id")
                self_return.format.internebezeichnung = eb("internebezeichnung").ToString
                self_return.format.alpha = Convert.ToInt16(eb("alpha"))
                self_return.format.r = Convert.ToInt16(eb("r"))
                self_return.format.g = Convert.ToInt16(eb("g"))
                self_return.format.b = Convert.ToInt16(eb("b"))

                self_return.format.text1 = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(txt_lng_de_text1("format").ToString)
                self_return.format.text1.text = New Strukturen.Daten_text With {.lng_de = txt_lng_de_text1("inhalt").ToString, .lng_gb = txt_lng_gb_text1("inhalt").ToString}

                self_return.format.text2 = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(txt_lng_de_text2("format").ToString)
                self_return.format.text2.text = New Strukturen.Daten_text With {.lng_de = txt_lng_de_text2("inhalt").ToString, .lng_gb = txt_lng_gb_text2("inhalt").ToString}

                Dim ebene_alpha As Object = eb("ebene_alpha")
                Dim ebene_r As Object = eb("ebene_r")
                Dim ebene_g As Object = eb("ebene_g")
                Dim ebene_b As Object = eb("ebene_b")

                If Not IsDBNull(ebene_alpha) AndAlso Not IsDBNull(ebene_r) AndAlso Not IsDBNull(ebene_g) AndAlso
                   Not IsDBNull(ebene_b) Then
                    self_return.ebene = New Strukturen.Daten_ebene With {
                        .alpha = Convert.ToInt16(ebene_alpha),
                        .r = Convert.ToInt16(ebene_r),
                        .g = Convert.ToInt16(ebene_g),
                        .b = Convert.ToInt16(ebene_b)
                    }
                End If

            End If
        End If

        ' References are collected exactly as in getEinzelebene.
        self_return.ref = New List(Of Long)
        Dim ebene_refs As DataTable = GetEbeneRefs(self_return.id)
        If Not IsNothing(ebene_refs) Then
            For Each ebene As Object In ebene_refs.Rows
                self_return.ref.Add(Convert.ToInt64(ebene("ref_ebene_id")))
            Next
        End If

        Return self_return

    End Function

    ''' <summary>
    ''' Builds a full record for each ebene that GetEbeneRefsReverse returns for ebene_id. Any
    ''' exception, including one thrown by getEinzelebene for a missing text row, ends the loop
    ''' silently, so the list may be partial or empty but is never Nothing.
    ''' </summary>
    Public Function GetEbeneButtons(ebene_id As Long) As List(Of Strukturen.Daten_eintraege)
        Dim self_return As New List(Of Strukturen.Daten_eintraege)
        Try
            Dim ebene_refs_reverse As DataTable = GetEbeneRefsReverse(ebene_id)
            For Each ebene As Object In ebene_refs_reverse.Rows
                ' The ebene_id cell is an Object, converted to Long when passed to getEinzelebene.
                self_return.Add(getEinzelebene(ebene("ebene_id")))
            Next
        Catch ex As Exception
        End Try

        Return self_return
    End Function

    ''' <summary>
    ''' Same as GetEbeneButtons but with mini records. The silent catch likewise leaves whatever
    ''' records were built before a failure.
    ''' </summary>
    Public Function GetEbeneButtons_mini(ebene_id As Long) As List(Of Strukturen.Daten_eintraege)
        Dim self_return As New List(Of Strukturen.Daten_eintraege)
        Try
            Dim ebene_refs_reverse As DataTable = GetEbeneRefsReverse(ebene_id)
            For Each ebene As Object In ebene_refs_reverse.Rows
                self_return.Add(getEinzelebene_mini(ebene("ebene_id")))
            Next
        Catch ex As Exception

        End Try

        Return self_return
    End Function


    Partial Public Class DatabaseApiWrapper
        ''' <summary>
        ''' database is always queried first. originalApi is typed as Object, so its GetEbene,
        ''' GetZentraltexte, GetDokumentdetailsById and GetLastUpdate calls are late-bound and
        ''' resolved only at run time.
        ''' </summary>
        Private database As Class_sqli
        Private originalApi As Object
        Private licenseKey As String

        ''' <summary>
        ''' Set once in the constructor and never changed by the code here, so one wrapper keeps the
        ''' same online or offline decision for its whole lifetime.
        ''' </summary>
        Private _isOffline As Boolean

        ''' <summary>
        ''' Reachability is checked only once, here; later calls rely on this result.
        ''' </summary>
        Public Sub New(db As Class_sqli, api As Object, key As String)
            Me.database = db
            Me.originalApi = api
            Me.licenseKey = key

            ' Initial Reachability prüfen
            Me._isOffline = Not CheckApiReachability()
        End Sub

        Public ReadOnly Property IsOffline As Boolean
            Get
                Return _isOffline
            End Get
        End Property

        ''' <summary>
        ''' Reports only the reachability flag, not the source that actually answered. A lookup
        ''' served locally still reports "Online API" while the wrapper is online.
        ''' </summary>
        Public ReadOnly Property DataSource As String
            Get
                If Not _isOffline Then Return "Online API" Else Return "Offline Database"
            End Get
        End Property

        ''' <summary>
        ''' A non-Nothing local result wins. Otherwise the API is asked only when online and set. If
        ''' the local lookup throws, the API is tried once more and its own failure is swallowed,
        ''' giving Nothing.
        ''' </summary>
        Public Function GetEbene(ebeneId As Long) As Object
            Try
                Dim dbResult As Object = database.GetEbeneFromDatabase(ebeneId)
                If dbResult IsNot Nothing Then Return dbResult

                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Return originalApi.GetEbene(ebeneId)
                End If

                Return Nothing
            Catch ex As Exception
                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Try
                        Return originalApi.GetEbene(ebeneId)
                    Catch
                    End Try
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' An empty local list also triggers the API fallback. The local path and the final
        ''' fallback both return a list, but the API result is passed through unchanged.
        ''' </summary>
        Public Function GetZentraltexte(ebeneId As Long) As List(Of Object)
            Try
                Dim dbResult As List(Of Object) = database.GetZentraltexteFromDatabase(ebeneId)
                If dbResult IsNot Nothing AndAlso dbResult.Count > 0 Then Return dbResult

                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Return originalApi.GetZentraltexte(ebeneId)
                End If

                Return New List(Of Object)()
            Catch ex As Exception
                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Try
                        Return originalApi.GetZentraltexte(ebeneId)
                    Catch
                    End Try
                End If
                Return New List(Of Object)()
            End Try
        End Function

        ''' <summary>
        ''' Uses the same local-first, API-second order and exception handling as GetEbene.
        ''' </summary>
        Public Function GetDokumentdetailsById(dokumentId As Long) As Object
            Try
                Dim dbResult As Object = database.GetDokumentDetailsFromDatabase(dokumentId)
                If dbResult IsNot Nothing Then Return dbResult

                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Return originalApi.GetDokumentdetailsById(dokumentId)
                End If

                Return Nothing
            Catch ex As Exception
                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    Try
                        Return originalApi.GetDokumentdetailsById(dokumentId)
                    Catch
                    End Try
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A local time above DateTime.MinValue is returned directly. The MinValue sentinel from
        ''' GetLastSyncTime sends the call to the API. When offline, or on any error, the result is
        ''' DateTime.Now, so a caller cannot tell missing data from a fresh update.
        ''' </summary>
        Public Function GetLastUpdate() As DateTime
            Try
                Dim dbResult As DateTime = database.GetLastSyncTime()
                If dbResult > DateTime.MinValue Then Return dbResult

                If Not _isOffline AndAlso originalApi IsNot Nothing Then
                    ' CType throws if the API result is not convertible to DateTime, and the Catch
                    ' then returns DateTime.Now. Unlike the other methods, this Catch does not
                    ' retry the API.
                    Return CType(originalApi.GetLastUpdate(), DateTime)
                End If

                Return DateTime.Now
            Catch ex As Exception
                Return DateTime.Now
            End Try
        End Function

    End Class

End Class
