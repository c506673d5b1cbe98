Imports System.Security.Cryptography

''' <summary>
''' Tests the cache's query and write helpers on separate caches from NeuerCache, plus the level
''' tree, the customer row, encryption and the waiting window; each test closes or disposes what it
''' opens.
''' </summary>
Public Class ZenviLiaTests

    ' Z1: statistics, the changelog by date and the customers with their licences.
    <Fact>
    Public Sub Abfragen_StatistikChangelogUndKunden()
        Dim db = NeuerCache("Z1Q")
        db.InsertText("abcd", Nothing, "datei", "de", 1, Date.Now)
        db.InsertText("ab", Nothing, "datei", "gb", 1, Date.Now)
        db.InsertText("x", Nothing, "ebene", "de", 1, Date.Now)
        ' Three texts make two art groups, datei with two rows across de and gb and ebene with
        ' one; row 0 must be datei with a Long count of 2, so the count groups by art regardless
        ' of language.
        Dim statistik = db.GetTextStatistics().Rows(0)
        Assert.Equal("datei", statistik("art"))
        Assert.Equal(2L, statistik("count"))
        Assert.Equal(19, db.GetTableSizes().Rows.Count)

        db.InsertChangelog(1, "{}")
        ' The bounds come from UtcNow and span ten minutes around the entry just written, while a
        ' range in 2000 returns no rows at all.
        Assert.Equal(1, db.GetChangelogByDate(Date.UtcNow.AddMinutes(-5), Date.UtcNow.AddMinutes(5)).Rows.Count)
        Assert.Equal(0, db.GetChangelogByDate(New Date(2000, 1, 1), New Date(2001, 1, 1)).Rows.Count)

        Dim mit = db.InsertKunde("Mit", "K-1", Date.Now)
        Dim ohne = db.InsertKunde("Ohne", "K-2", Date.Now)
        db.InsertLicens(CInt(mit), "100", "true", "false", "A", Nothing, Nothing, Date.Now)
        db.InsertLicens(CInt(mit), "101", Nothing, Nothing, "B", Nothing, Nothing, Date.Now)
        Dim kunden = db.GetKundenStrukturiert()
        ' Licences come back in insertion order, so the serial numbers read 100 then 101.
        Assert.Equal({"100", "101"}, kunden(mit).lizenzen.Select(Function(l) l.serialnumber))
        ' Licence 101 was inserted with Nothing for both flag arguments, yet its admin must still
        ' read "false".
        Assert.Equal("false", kunden(mit).lizenzen(1).admin)
        ' A customer without licences gets an empty list rather than Nothing, since Assert.Empty
        ' would fail on Nothing.
        Assert.Empty(kunden(ohne).lizenzen)
        db.CloseConnection()
    End Sub

    ' The notice in force is the latest one whose date has come; without one, nothing needs confirming.
    <Fact>
    Public Sub Hinweis_GiltAbSeinemDatum()
        Dim db = NeuerCache("Z2D")
        Assert.True(db.IsCurrentHinweisConfirmedForLicense("1"))
        db.InsertHinweis(New Date(2020, 1, 1), "alt", "old")
        Dim gueltig = db.InsertHinweis(New Date(2021, 6, 1), "neu", "new")
        ' A notice dated three days ahead is not yet in force, so the June 2021 one, the latest
        ' with a past date, wins over both the 2020 one and the future one.
        db.InsertHinweis(Date.Now.AddDays(3), "kommt", "coming")
        Assert.Equal(gueltig, db.GetCurrentActiveHinweis().Rows(0)("hinweis_id"))
        Assert.Equal("neu", db.GetCurrentHinweisForDialog().Rows(0)("text_de"))
        ' Once a notice is in force, licence "1" has not confirmed it, so the check turns False.
        Assert.False(db.IsCurrentHinweisConfirmedForLicense("1"))
        db.CloseConnection()
    End Sub

    ' Tables without any change stamp report 1900; so does a name that is not a plain table name.
    <Fact>
    Public Sub LetzteAenderung_OhneStempel1900()
        Dim db = NeuerCache("Z1L")
        ' ebene has no rows yet, so even a real table falls back to the 1900 stamp in exactly this
        ' text format.
        Assert.Equal("1900-01-01 00:00:00", db.GetLastChangeForTable("ebene"))
        ' The appended statement must not run: the same fallback comes back, and the ebene insert
        ' further down still succeeds.
        Assert.Equal("1900-01-01 00:00:00", db.GetLastChangeForTable("ebene; DROP TABLE ebene"))
        Assert.Equal("1900-01-01 00:00:00", db.GetLastChangeForTable("fehlt"))
        ' getLatestChanges returns a Date and keeps the 1900 floor until a stamped row exists; a
        ' single ebene dated 2024-02-03 04:05:06 then becomes the result.
        Assert.Equal(New Date(1900, 1, 1), db.getLatestChanges())
        db.InsertEbene("a", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New Date(2024, 2, 3, 4, 5, 6))
        Assert.Equal(New Date(2024, 2, 3, 4, 5, 6), db.getLatestChanges())
        db.CloseConnection()
    End Sub

    ' The documents of a level and of the levels in its history, each link once.
    <Fact>
    Public Sub DokumenteEinerEbene_MitIhrerHerkunft()
        Dim db = NeuerCache("Z1D")
        For Each datei In {1, 2, 3, 4}
            ' The four files are expected to get ids 1 to 4 in insertion order, which the links
            ' below rely on.
            db.InsertDatei("d" & datei & ".pdf", "pdf", 1, Nothing, Nothing, Date.Now)
        Next
        ' File 1 goes to level 5, files 2 and 3 to levels 2 and 3, and file 4 to level 9, which is
        ' never queried, so file 4 must never appear.
        db.InsertZuordnungDateiEbene(1, 5)
        db.InsertZuordnungDateiEbene(2, 2)
        db.InsertZuordnungDateiEbene(3, 3)
        db.InsertZuordnungDateiEbene(4, 9)
        Dim ids = Function(t As DataTable) t.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("datei_id"))).OrderBy(Function(x) x).ToList()
        ' Passing levels 2 and 3 as the history adds their files 2 and 3 to level 5's own file 1.
        Assert.Equal({1L, 2L, 3L}, ids(db.GetDokumenteByEbene(5, New List(Of Long) From {2, 3})))
        ' A Nothing history and an empty one both yield only the level's own file.
        Assert.Equal({1L}, ids(db.GetDokumenteByEbene(5, Nothing)))
        Assert.Equal({1L}, ids(db.GetDokumenteByEbene(5, New List(Of Long))))
        ' A level with no linked files yields Nothing rather than an empty table, so callers must
        ' check for it.
        Assert.Null(db.GetDokumenteByEbene(6, Nothing))
        db.CloseConnection()
    End Sub

    ' An incremental sync takes the licence tables whole and other tables only where they changed.
    <Fact>
    Public Sub InkrementellerSync_LizenztabellenGanzAndereNurGeaendert()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            db.UpdateKunde(1, "lokal", "K-1001", New Date(2099, 1, 1))
            db.UpdateText(1, "lokal", Nothing, "ebene_name", "de", 1, New Date(2099, 1, 1))
            ' Both local edits carry a 2099 stamp, newer than anything on the server; afterwards
            ' the customer name is the server's again while the text keeps the local value.
            Abwarten(db.datenupdate(Nothing, Nothing))
            Assert.Equal("Muster GmbH", db.GetKundenByLicense(Schluessel).Rows(0)("name"))
            Assert.Equal("lokal", db.GetTexte("de", 1, "ebene_name").Rows(0)("inhalt"))
            db.CloseConnection()
        End Using
    End Sub

    ' Z6: the level tree loads lazily and double clicks mark and unmark levels.
    <Fact>
    Public Sub Baum_LaedtNachUndMarkiertPerDoppelklick()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache("Z6")
            For Each name In {"a", "b", "c", "d"}
                db.InsertEbene(name, 0, 0, 0, 255, 255, 255, 255, Date.Now)
            Next
            ' Levels 1 and 2 hang under root 0, 3 under 1, and 4 under 3, so level 3 has a child
            ' to load on expand.
            db.InsertZuordnungEbeneEbene(1, 0)
            db.InsertZuordnungEbeneEbene(2, 0)
            db.InsertZuordnungEbeneEbene(3, 1)
            db.InsertZuordnungEbeneEbene(4, 3)
            ' Only level 3 gets a German name, and its node text is built as id, " | " and that
            ' name.
            db.InsertText("Pumpe", Nothing, "ebene_name", "de", 3, Date.Now)

            Dim baum As New Tree(db)
            Dim ereignisse As New List(Of String)
            AddHandler baum.refAdded, Sub(id) ereignisse.Add("+" & id)
            AddHandler baum.refRemoved, Sub(id) ereignisse.Add("-" & id)
            AddHandler baum.Tree_chanded, Sub(s, e) ereignisse.Add("!")
            Dim fenster As New Form()
            Dim ansicht As New TreeView()
            fenster.Controls.Add(ansicht)
            fenster.Show()
            ' Level 2 is passed in as already referenced, which is why its node shows light blue.
            baum.GetEbenenbaum(ansicht, New List(Of Long) From {2})

            Dim wurzel = ansicht.Nodes("0")
            Assert.Equal({"1", "2"}, wurzel.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name))
            Assert.Equal(Color.LightBlue, wurzel.Nodes("2").BackColor)
            Dim pumpe = wurzel.Nodes("1").Nodes("3")
            Assert.Equal("3 | Pumpe", pumpe.Text)
            ' A node whose children are not loaded yet holds one child named placeholder, and
            ' Expand replaces it with the real child 4.
            Assert.Equal("placeholder", pumpe.Nodes(0).Name)
            pumpe.Expand()
            Assert.Equal("4", pumpe.Nodes(0).Name)

            ' TreeView offers no public way to raise a node double click, so its protected
            ' OnNodeMouseDoubleClick is invoked by reflection with a left-button, two-click event.
            Dim doppelklick = Sub(knoten As TreeNode) GetType(TreeView).GetMethod("OnNodeMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                                  .Invoke(ansicht, {New TreeNodeMouseClickEventArgs(knoten, MouseButtons.Left, 2, 0, 0)})
            doppelklick(pumpe)
            Assert.Equal(Color.LightGreen, pumpe.BackColor)
            doppelklick(pumpe)
            doppelklick(wurzel.Nodes("2"))
            ' Each toggle raises refAdded or refRemoved before Tree_chanded: level 3 is added and
            ' removed again, and the preselected level 2 is removed.
            Assert.Equal({"+3", "!", "-3", "!", "-2", "!"}, ereignisse)
            Assert.Empty(baum.GetRef())
            fenster.Dispose()
            db.CloseConnection()
        End Using
    End Sub

    ' Z7: a customer row counts its licences and reports clicks; the header row has no delete button.
    <Fact>
    Public Sub KundenZeile_ZaehltLizenzenUndMeldetKlicks()
        Dim kunde As New Strukturen.Daten_Kunden With {.kunde_id = 4, .name = "Muster", .kundennummer = "K-4",
            .lizenzen = New List(Of Strukturen.Daten_licens) From {New Strukturen.Daten_licens With {.licens_id = 5},
                                                                   New Strukturen.Daten_licens With {.licens_id = 0},
                                                                   New Strukturen.Daten_licens With {.licens_id = 7}}}
        Dim fenster As New Form()
        ' A row with titel True acts as the header, with the caption Kundenname and no visible
        ' delete button.
        Dim kopf As New UserControl_kunde With {.titel = True}
        Dim zeile As New UserControl_kunde With {.kunde = kunde}
        Dim ereignisse As New List(Of String)
        AddHandler zeile.UC_Click, Sub(s, e, k) ereignisse.Add("klick " & k.name)
        AddHandler zeile.UC_DoubleClick, Sub(s, e, k) ereignisse.Add("doppel " & k.name)
        AddHandler zeile.UC_ClickDelete, Sub(s, e, k) ereignisse.Add("weg " & k.name)
        fenster.Controls.AddRange({kopf, zeile})
        fenster.Show()
        Assert.Equal("Kundenname", kopf.Label_Name.Text)
        Assert.False(kopf.Button_delete.Visible)
        ' Licence id 0 is not counted, so three entries show as "(2)".
        Assert.Equal("(2)", zeile.Label1.Text)
        Assert.Equal("K-4", zeile.Label_kundennummer.Text)
        Klicken(zeile.Label_Name)
        ' OnDoubleClick is protected on Control, so reflection raises it, and each of the three
        ' handlers receives the row's customer as k.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(zeile, {EventArgs.Empty})
        zeile.Button_delete.PerformClick()
        Assert.Equal({"klick Muster", "doppel Muster", "weg Muster"}, ereignisse)
        fenster.Dispose()
    End Sub

    ' Z8: encryption and base64 round trips; another key cannot decrypt.
    <Fact>
    Public Sub Verschluesselung_UndBase64()
        ' A fresh Crypt built with the same key string decrypts the result, whereas "4712" must
        ' throw a CryptographicException or a subtype.
        Dim geheim = New Crypt("4711").Verschlüsseln("Grüße aus dem Werk")
        Assert.Equal("Grüße aus dem Werk", New Crypt("4711").Entschlüsseln(geheim))
        Assert.ThrowsAny(Of CryptographicException)(Function() New Crypt("4712").Entschlüsseln(geheim))
        ' Umlauts and ß must survive the base64 round trip unchanged.
        Assert.Equal("Grüße", Class_base64.FromBase64(Class_base64.ToBase64("Grüße")))
    End Sub

    ' Z8: the waiting window's progress and its remaining-time estimate after 20 seconds.
    <Fact>
    Public Sub Bittewarten_ZeigtFortschrittUndRestzeit()
        Dim warten As New Form_bittewarten()
        warten.Show()
        warten.SetMax(120)
        warten.SetAktuell(10, "Lade")
        Assert.Equal("10/120", warten.Label_zahl.Text)
        Assert.Equal("Lade", warten.Label_status.Text)
        ' Setting the private startTime back 60 seconds fakes elapsed time, so 30 of 120 steps
        ' done in 60 s gives 2 s per step, and the remaining 90 steps take 180 s, shown as 03:00.
        GetType(Form_bittewarten).GetField("startTime", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(warten, Date.Now.AddSeconds(-60))
        warten.SetAktuell(30)
        Assert.Equal("Geschätzte Restzeit: 03:00 - 30/120", warten.Label_zahl.Text)
        ' A value above the maximum leaves the bar at 120 instead of failing.
        warten.SetAktuell(500)
        Assert.Equal(120, warten.ProgressBar1.Value)
        ' Ende_jetzt must leave the window disposed, not merely hidden.
        warten.Ende_jetzt()
        Assert.True(warten.IsDisposed)
    End Sub
End Class
