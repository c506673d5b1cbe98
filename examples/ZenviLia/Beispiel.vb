''' <summary>
''' Fills a fresh cache through Class_sqli's own inserts, then shows its level tree (double clicks
''' mark levels) and its customers with their licence counts. It asks no server.
''' </summary>
Module Beispiel
    Sub Main()
        Dim datei = Path.Combine(Path.GetTempPath(), "zenvilia-beispiel.db")
        ' Deleting the old file makes every run start from an empty cache, so the inserts below do
        ' not pile duplicate levels and customers onto an earlier run's rows.
        If File.Exists(datei) Then File.Delete(datei)
        Dim db As New Class_sqli(datei)

        Dim ebenen As New Dictionary(Of String, Long)
        ' Parents stand before their children in this list, because a child looks up its parent's
        ' id in ebenen when it is linked. An empty parent name links the level to 0, meaning no
        ' parent here.
        For Each eintrag In {("Anlage", "", 0L), ("Wartung", "", 0L), ("Pumpe", "Anlage", 0L), ("Motor", "Anlage", 0L), ("Lager", "Pumpe", 0L)}
            ' The level row gets the lowercased name, while InsertText below stores the name as
            ' written, in German, under ebene_name for the returned id.
            Dim id = db.InsertEbene(eintrag.Item1.ToLower(), 0, 0, 0, 255, 255, 255, 255, Date.Now)
            ebenen(eintrag.Item1) = id
            db.InsertZuordnungEbeneEbene(id, If(eintrag.Item2 = "", 0, ebenen(eintrag.Item2)))
            db.InsertText(eintrag.Item1, Nothing, "ebene_name", "de", id, Date.Now)
        Next
        Dim muster = db.InsertKunde("Muster GmbH", "K-1001", Date.Now)
        db.InsertLicens(CInt(muster), "4711001", "false", "false", "Werk Nord", Nothing, Nothing, Date.Now)
        db.InsertLicens(CInt(muster), "4711003", "false", "true", "Werk Süd", Nothing, Nothing, Date.Now)
        Dim beispiel = db.InsertKunde("Beispiel AG", "K-1002", Date.Now)
        db.InsertLicens(CInt(beispiel), "4711002", "false", "false", "Beispiel AG", Nothing, Nothing, Date.Now)

        Dim fenster As New Form With {.Text = "Ebenen und Kunden", .ClientSize = New Size(900, 400)}
        Dim ansicht As New TreeView With {.Dock = DockStyle.Left, .Width = 300}
        Dim kunden As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        ' Docking is laid out from the last control in the collection backwards, so the tree takes
        ' its 300 pixels on the left before the customer panel fills the rest.
        fenster.Controls.AddRange({kunden, ansicht})
        kunden.Controls.Add(New UserControl_kunde With {.titel = True})
        For Each kunde In db.GetKundenStrukturiert().Values
            kunden.Controls.Add(New UserControl_kunde With {.kunde = kunde})
        Next

        Dim baum As New Tree(db)
        ' Each time Tree_chanded fires, the title is rebuilt from GetRef, the references of the
        ' levels marked so far.
        Dim markiert = Sub() fenster.Text = "Markiert: " & String.Join(", ", baum.GetRef())
        AddHandler baum.Tree_chanded, Sub(s, e) markiert()
        ' The tree is filled once the window is shown, and every node is expanded so that all five
        ' levels are visible.
        AddHandler fenster.Shown, Sub() baum.GetEbenenbaum(ansicht).ExpandAll()
        Application.Run(fenster)
        ' Runs only after Application.Run returns, that is, once the window has been closed.
        db.CloseConnection()
    End Sub
End Module
