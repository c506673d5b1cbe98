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
                                 Assert.False(hinweis.Button1.Enabled)
                                 hinweis.CheckBox2.Checked = True
                                 Assert.True(hinweis.Button1.Enabled)
                                 ' After this tick, so that the confirmation's message box gets closed.
                                 hinweis.BeginInvoke(Sub() Klicken(hinweis.Button1))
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

    ' G4: closing the notice without accepting tells the caller.
    <Fact>
    Public Sub Hinweis_OhneBestaetigungGeschlossen_MeldetAbbruch()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            Dim abgebrochen = False
            Dim hinweis As New Form_Hinweis With {.database = db, .Api = New API("", Schluessel, db)}
            AddHandler hinweis.UC_hinweis_cancled, Sub() abgebrochen = True
            hinweis.ShowDialog()
            Assert.True(abgebrochen)
            Assert.Contains("Verwendung", hinweis.RichTextBox1.Text)
            hinweis.sprache("gb")
            Assert.Contains("proper use", hinweis.RichTextBox1.Text)
            hinweis.Dispose()
            db.CloseConnection()
        End Using
    End Sub
End Class
