Public Class HinweisTests

    ' G4: shown for a key that has not confirmed the notice, accepted with both boxes ticked, and
    ' not shown again once the server has the confirmation.
    <Fact>
    Public Sub Hinweis_ErscheintBisErBestaetigtIst()
        Using dialoge As New Dialoge()
            Dim gezeigt As New List(Of Form_Hinweis)
            dialoge.Eigene = Function(f)
                                 Dim hinweis = TryCast(f, Form_Hinweis)
                                 If hinweis Is Nothing Then Return False
                                 If gezeigt.Contains(hinweis) Then Return True
                                 gezeigt.Add(hinweis)
                                 hinweis.CheckBox1.Checked = True
                                 Assert.False(hinweis.Button_akzeptieren.Enabled)
                                 hinweis.CheckBox2.Checked = True
                                 Assert.True(hinweis.Button_akzeptieren.Enabled)
                                 ' After this tick, so that the confirmation's message box gets closed.
                                 hinweis.BeginInvoke(Sub() Klicken(hinweis.Button_akzeptieren))
                                 Return True
                             End Function
            Dim hf = OffenesHauptfenster(Schluessel, bestaetigen:=False)
            Assert.Single(gezeigt)
            Assert.Equal(0, CInt(hf.GetAktuelleEbene()))
            Schliessen(hf)

            hf = OffenesHauptfenster(Schluessel, bestaetigen:=False)
            Assert.Single(gezeigt)
            Schliessen(hf)
            gezeigt.Single().Dispose()
        End Using
    End Sub

    ' G4: closing the notice (shown in the key's language, RTF from base64) without accepting ends
    ' the program: the main window and the licence form close, and no level is built.
    <Fact>
    Public Sub Hinweis_OhneBestaetigungGeschlossen_BeendetDasProgramm()
        Using dialoge As New Dialoge()
            Dim ablage As New Class_sqli(Path.GetTempFileName())
            ablage.setActualKey(Schluessel)
            AufDemServer(ablage, "DELETE FROM hinweis_ok WHERE license_id = 1")
            ablage.CloseConnection()
            If Directory.Exists(Ordner(Schluessel)) Then Directory.Delete(Ordner(Schluessel), True)
            Dim texte As New List(Of String)
            Dim hinweis As Form_Hinweis = Nothing
            dialoge.Eigene = Function(f)
                                 If hinweis Is Nothing AndAlso TypeOf f Is Form_Hinweis Then
                                     hinweis = f
                                     texte.Add(hinweis.RichTextBox1.Text)
                                     hinweis.sprache("gb")
                                     texte.Add(hinweis.RichTextBox1.Text)
                                 End If
                                 Return False
                             End Function
            Dim fl = Weiter(Schluessel)
            Dim hf = fl.Hauptfenster
            Dim gebaut = False
            AddHandler hf.FlowLayoutPanel_ebene.ControlAdded, Sub(s, e) gebaut = gebaut OrElse TypeOf e.Control Is UserControl_button
            Assert.True(Dialoge.Warten(Function() hf.IsDisposed AndAlso fl.IsDisposed, 120))
            Assert.False(gebaut)
            Assert.Contains("Verwendung", texte(0))
            Assert.Contains("proper use", texte(1))
            hinweis.Dispose()
        End Using
    End Sub
End Class
