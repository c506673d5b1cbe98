''' <summary>
''' Drives the main window through the cache data of the seeded second key. Each test opens a synced
''' window with OffenesHauptfenster and raises clicks through reflection on buttons, pictures or
''' document entries. It then reads back the current level, the controls built into
''' FlowLayoutPanel_ebene and Panel_dokumente, the title and the back list. Buttons, Dokumente and
''' Hinunter are the shared probes, and every test ends with Schliessen so that the key's folder can
''' be deleted again.
''' </summary>
Public Class NavigationTests

    Private Shared Function Buttons(hf As Form_Hauptfenster) As List(Of UserControl_button)
        Return Steuerelemente(Of UserControl_button)(hf.FlowLayoutPanel_ebene)
    End Function

    ''' <summary>
    ''' Sorting by Top puts the ids in screen order, from top to bottom.
    ''' </summary>
    Private Shared Function Dokumente(hf As Form_Hauptfenster) As List(Of Long)
        Return Steuerelemente(Of UserControl_dokument)(hf.Panel_dokumente).OrderBy(Function(d) d.Top).Select(Function(d) d.Dokumenteninhalt.id).ToList()
    End Function

    Private Shared Sub Hinunter(hf As Form_Hauptfenster, ebene As Long)
        ' Single fails the test at the click when no button, or more than one, carries that level
        ' id.
        Klicken(Buttons(hf).Single(Function(b) b.Buttoninhalt.id = ebene))
    End Sub

    ' G5: headings, buttons, drop-downs and documents of a level and its ancestors; down, back, home.
    <Fact>
    Public Sub EbeneLaden_ZeigtEbenenUndNavigiert()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            ' The window opens at the root, level 0, with one heading and buttons for levels 1 and
            ' 2.
            Assert.Equal(0, CInt(hf.GetAktuelleEbene()))
            Assert.Single(Steuerelemente(Of UserControl_Label)(hf.FlowLayoutPanel_ebene))
            Assert.Equal({1L, 2L}, Buttons(hf).Select(Function(b) b.Buttoninhalt.id))
            Assert.Empty(Dokumente(hf))

            Hinunter(hf, 1)
            Assert.Equal(Color.FromArgb(255, 230, 240, 250), hf.FlowLayoutPanel_ebene.BackColor)
            Assert.Equal({3L}, Buttons(hf).Select(Function(b) b.Buttoninhalt.id))
            Assert.Equal({1L}, Dokumente(hf))

            Hinunter(hf, 3)
            Assert.Single(Steuerelemente(Of UserControl_select)(hf.FlowLayoutPanel_ebene))
            ' Level 3 lists its own document and level 1's, so ancestors' documents appear too;
            ' sorting ignores their screen order.
            Assert.Equal({1L, 2L}, Dokumente(hf).OrderBy(Function(x) x))
            Assert.StartsWith("easyVERSION 6.254 (", hf.Text)
            ' The path names each level passed: the root (no name), Anlage, then the current one.
            Assert.EndsWith(") ->->->Anlage=>Pumpe", hf.Text)
            ' zurückspeicher holds the levels passed on the way down, oldest first: root 0, then
            ' 1; the current level 3 is not in it.
            Assert.Equal({0, 1}, hf.zurückspeicher)

            Klicken(hf.PictureBox_zurück)
            Assert.Equal(1, CInt(hf.GetAktuelleEbene()))
            ' The mouse's XButton1 on the window acts like the back picture, here taking the
            ' window from 1 back to 0.
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(hf, {New MouseEventArgs(MouseButtons.XButton1, 1, 0, 0, 0)})
            Assert.Equal(0, CInt(hf.GetAktuelleEbene()))
            ' With the way back empty at the root, the back picture is disabled.
            Assert.False(hf.PictureBox_zurück.Enabled)

            Hinunter(hf, 2)
            Klicken(hf.PictureBox_Home)
            Assert.Equal(0, CInt(hf.GetAktuelleEbene()))

            ' Home from a deep level, down once more, then back twice: the root ends the way back.
            Hinunter(hf, 1)
            Hinunter(hf, 3)
            Klicken(hf.PictureBox_Home)
            Hinunter(hf, 2)
            ' Home from 3 lands at 0 and going down to 2 stores 0, so the first back returns to 0
            ' and the second finds nothing left and stays there.
            Klicken(hf.PictureBox_zurück)
            Klicken(hf.PictureBox_zurück)
            Assert.Equal(0, CInt(hf.GetAktuelleEbene()))
            Assert.False(hf.PictureBox_zurück.Enabled)

            ' In admin mode, rebuilding a level shows the admin label, puts the level id in
            ' brackets into the title and makes each document's id label visible.
            hf.Api.SetAdmin()
            hf.EbeneLaden(1)
            Assert.True(hf.Label_Admin.Visible)
            Assert.Contains("->[1]", hf.Text)
            Assert.True(Steuerelemente(Of UserControl_dokument)(hf.Panel_dokumente).Single().Label_id.Visible)
            Schliessen(hf)
        End Using
    End Sub

    ' G5 on uneven cache data: a heading without its English text, levels that are each other's parents.
    <Fact>
    Public Sub EbeneLaden_UeberschriftOhneEnglischUndElternImKreis()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            ' Deleting text 22 removes the heading's English text; the heading is still built,
            ' with an empty English string.
            hf.database.ExecuteNonQuery("DELETE FROM text WHERE text_id = 22")
            Hinunter(hf, 1)
            Dim kopf = Steuerelemente(Of UserControl_Label)(hf.FlowLayoutPanel_ebene).Single().labelinhalt.text
            Assert.Equal({"Anlagenübersicht", ""}, {kopf.lng_de, kopf.lng_gb})

            ' Making 3 the parent of 1 while 1 is already an ancestor of 3 closes a loop; loading
            ' 3 must still finish with the same two documents.
            hf.database.ExecuteNonQuery("UPDATE zuordnung_ebene_ebene SET ref_ebene_id = 3 WHERE ebene_id = 1")
            hf.EbeneLaden(3)
            Assert.Equal({1L, 2L}, Dokumente(hf).OrderBy(Function(x) x))
            Schliessen(hf)
        End Using
    End Sub

    ' G6: the chosen option's files are listed below the level's own documents.
    <Fact>
    Public Sub Auswahl_ListetDieDateienDerOptionUnterDenEigenen()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            hf.EbeneLaden(1)
            Hinunter(hf, 3)
            Dim auswahl = Steuerelemente(Of UserControl_select)(hf.FlowLayoutPanel_ebene).Single()
            Assert.Equal(2, auswahl.ComboBox1.Items.Count)
            ' Choosing the second option adds its file, id 4, after the level's two own documents.
            auswahl.ComboBox1.SelectedIndex = 1
            Dim liste = Dokumente(hf)
            Assert.Equal(3, liste.Count)
            Assert.Equal(4L, liste.Last())
            Assert.Equal({1L, 2L}, liste.Take(2).OrderBy(Function(x) x))
            Schliessen(hf)
        End Using
    End Sub

    ' G7: a document opens stamped with the licensee's name on every page, and prints.
    <Fact>
    Public Sub Dokument_OeffnetGestempeltUndDruckt()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            hf.EbeneLaden(1)
            Klicken(Steuerelemente(Of UserControl_dokument)(hf.Panel_dokumente).Single())
            ' The document window is found among the open forms after the click returns, so it is
            ' shown without a modal loop and Dialoge leaves it open.
            Dim fenster = Dialoge.Offen().OfType(Of Form_Dokument)().Single()
            Assert.Equal("Handbuch", fenster.Text)
            Dim stream = CType(fenster.DocumentViewer1.Document, MemoryStream)
            Assert.Same(fenster.Dokumenteninhalt, stream)
            Dim reader As New iTextSharp.text.pdf.PdfReader(stream.ToArray())
            Assert.Equal(2, reader.NumberOfPages)
            For seite = 1 To reader.NumberOfPages
                Dim inhalt = Text.Encoding.ASCII.GetString(reader.GetPageContent(seite))
                ' Both pages must carry the licensee's name with today's date in dd.MM.yyyy form.
                Assert.Contains("Beispiel AG " & Date.Now.ToString("dd.MM.yyyy"), inhalt)
                ' The stamp starts on the page.
                Dim ort = Text.RegularExpressions.Regex.Match(inhalt, "([\d.]+) ([\d.]+) Tm\s*\(Beispiel AG")
                ' The two numbers before Tm are the text's x and y position; each must lie within
                ' the page's width and height.
                Assert.InRange(Double.Parse(ort.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 0, reader.GetPageSize(seite).Width)
                Assert.InRange(Double.Parse(ort.Groups(2).Value, Globalization.CultureInfo.InvariantCulture), 0, reader.GetPageSize(seite).Height)
            Next

            Klicken(fenster.PictureBox_Drucken)
            Assert.Same(stream, fenster.DocumentPrinter1.Document)
            fenster.Dispose()

            ' A document the server no longer has opens empty; printing it fails, and says so.
            hf.database.ExecuteNonQuery("UPDATE datei SET dateiname = 'fehlt.pdf' WHERE datei_id = 1")
            Klicken(Steuerelemente(Of UserControl_dokument)(hf.Panel_dokumente).Single())
            Dim leer = Dialoge.Offen().OfType(Of Form_Dokument)().Single()
            Assert.Null(leer.Dokumenteninhalt)
            Klicken(leer.PictureBox_Drucken)
            ' Dialoge answers the error box and records its title, Fehler, as the last one closed.
            Assert.Equal("Fehler", dialoge.Geschlossen.Last())
            leer.Dispose()
            Schliessen(hf)
        End Using
    End Sub

    ' G8: the flag switches the language and rebuilds the level.
    <Fact>
    Public Sub Flagge_WechseltDieSprache()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            Dim texte = Function() Buttons(hf).Select(Function(b) b.Label1.Text).ToList()
            Assert.Equal({"Anlage A", "Wartung"}, texte())
            Klicken(hf.PictureBox_Sprache)
            ' The flag toggles between de and gb, and each click rebuilds the buttons in the new
            ' language.
            Assert.Equal("gb", hf.Sprache)
            Assert.Equal({"Plant A", "Maintenance"}, texte())
            Klicken(hf.PictureBox_Sprache)
            Assert.Equal({"Anlage A", "Wartung"}, texte())
            Schliessen(hf)
        End Using
    End Sub

    ' G9: the refresh button syncs, then fetches every document and icon into the key's cache.
    <Fact>
    Public Sub Aktualisieren_HoltAlleDokumenteUndIcons()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            Dim dateien = {"dokument_1_handbuch.pdf", "dokument_2_anleitung.pdf", "dokument_3_anleitung.pdf", "dokument_4_handbuch.pdf", "icon_1_pumpe.png"}
            ' Deleting the icon first makes refresh fetch a file that the first sync had already
            ' stored.
            File.Delete(Path.Combine(Ordner(Zweitschluessel), "icon_1_pumpe.png"))
            Klicken(hf.PictureBox_Aktuallisieren)
            ' The wait also covers the closing of Form_bittewarten, so Schliessen does not run
            ' while the fetch is still under way.
            Assert.True(Dialoge.Warten(Function() dateien.All(Function(d) File.Exists(Path.Combine(Ordner(Zweitschluessel), d))) AndAlso
                                            Not Dialoge.Offen().OfType(Of Form_bittewarten)().Any()))
            Schliessen(hf)
        End Using
    End Sub

    ' G12: started with an ev6:// link, the main window opens that level.
    <Fact, Trait("Ablauf", "Deeplink")>
    Public Sub Deeplink_OeffnetDieEbene()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            ' This test runs only when Programm is started with a link; the window then opens at
            ' level 3 with its drop-down, and exactly one dialog was closed on the way.
            Assert.Equal(3, CInt(hf.GetAktuelleEbene()))
            Assert.Single(Steuerelemente(Of UserControl_select)(hf.FlowLayoutPanel_ebene))
            Assert.Single(dialoge.Geschlossen)
            Schliessen(hf)
        End Using
    End Sub
End Class
