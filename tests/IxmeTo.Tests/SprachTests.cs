/*
 * Test helper Sprachen rewrites the language folder and reloads the process-wide LanguageManager
 * singleton. Each test calls Schreiben first because all tests share the singleton's state. The
 * files hold de-DE and en-US with flags that differ only in width, plus one malformed file. The
 * tests check text fallback, language changes, flag conversion, form translation, a confirmation
 * dialog answered by a timer, and the selector control, whose private fields are read by
 * reflection.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using IxmeTo;
using Newtonsoft.Json;
using Xunit;

namespace IxmeTo.Tests
{
    // Writes the language files the tests run on into LanguageFiles beside the tests and loads them.
    static class Sprachen
    {
        /// <summary>
        /// This is the same folder LanguageManager builds from BaseDirectory, so ReloadLanguages
        /// finds these files.
        /// </summary>
        public static readonly string Ordner = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles");

        /// <summary>
        /// Flags are told apart by width: de-DE gets 2 pixels and en-US gets 3, each 2 pixels high.
        /// </summary>
        public static string Flagge(int breite)
        {
            using (var bild = new Bitmap(breite, 2))
            using (var ms = new MemoryStream())
            {
                bild.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return Convert.ToBase64String(ms.ToArray());
            }
        }

        public static void Schreiben(bool mitDeutsch = true)
        {
            Directory.CreateDirectory(Ordner);
            // Every existing file is deleted so a file from an earlier call, such as de-DE, cannot
            // survive a call with mitDeutsch false.
            foreach (var datei in Directory.GetFiles(Ordner)) File.Delete(datei);
            if (mitDeutsch)
                Datei("de-DE", "Deutsch", 2, new Dictionary<string, string> {
                    ["Form.Title"] = "Titel", ["Form.Knopf.Text"] = "Speichern", ["Form.Feld.Tooltip"] = "Hilfe",
                    ["Form.Leer.Text"] = "nie", ["Nur.De"] = "nur deutsch", ["Gruss"] = "" });
            Datei("en-US", "English", 3, new Dictionary<string, string> {
                ["Form.Title"] = "Title", ["Nur.En"] = "english only", ["Gruss"] = "Hello" });
            // The malformed file is logged and skipped by LoadAvailableLanguages, so the tests
            // still see exactly two languages.
            File.WriteAllText(Path.Combine(Ordner, "kaputt.json"), "{ kein json");
            LanguageManager.Instance.ReloadLanguages();
            // ReloadLanguages keeps the previous current language if its code still exists, so the
            // language is set explicitly here. This also raises LanguageChanged.
            LanguageManager.Instance.ChangeLanguage(mitDeutsch ? "de-DE" : "en-US");
        }

        static void Datei(string code, string name, int flaggenbreite, Dictionary<string, string> texte)
        {
            var daten = new LanguageData { LanguageCode = code, LanguageName = name, FlagBase64 = Flagge(flaggenbreite), Texts = texte };
            File.WriteAllText(Path.Combine(Ordner, code + ".json"), JsonConvert.SerializeObject(daten));
        }

        // Answers each modal dialog with the given result, after the timer's tick.
        public static Timer Antworten(DialogResult antwort)
        {
            // On each tick, every open modal form gets the answer set through BeginInvoke. The
            // caller's using disposes the timer, which stops it.
            var timer = new Timer { Interval = 150 };
            timer.Tick += (s, e) =>
            {
                foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    f.BeginInvoke(new Action(() => f.DialogResult = antwort));
            };
            timer.Start();
            return timer;
        }
    }

    public class LanguageManagerTests
    {
        // I1: de-DE first, texts fall back to en-US, then to the key or the given default.
        [Fact]
        public void GetText_FaelltAufEnglischDannAufDenSchluesselZurueck()
        {
            Sprachen.Schreiben();
            var lm = LanguageManager.Instance;
            // de-DE is expected because Schreiben selects it.
            Assert.Equal("de-DE", lm.CurrentLanguage.LanguageCode);
            Assert.Equal(2, lm.GetAvailableLanguages().Count);
            Assert.Equal("nur deutsch", lm.GetText("Nur.De"));
            Assert.Equal("english only", lm.GetText("Nur.En"));
            // The German "Gruss" is empty, which counts as not found, so the English "Hello" is
            // returned.
            Assert.Equal("Hello", lm.GetText("Gruss"));
            // The key exists in neither language, so the key itself comes back.
            Assert.Equal("Fehlt", lm.GetText("Fehlt"));
            Assert.Equal("Standard", lm.GetText("Fehlt", "Standard"));
            Assert.Equal("nur deutsch", lm.GetText("Nur.De", "Standard"));
        }

        // I1: a language change is announced; an unknown code changes nothing.
        [Fact]
        public void ChangeLanguage_MeldetDenWechsel()
        {
            Sprachen.Schreiben();
            var lm = LanguageManager.Instance;
            int meldungen = 0;
            EventHandler zaehlen = (s, e) => meldungen++;
            // The handler is attached after Schreiben, so that call's own event is not counted.
            lm.LanguageChanged += zaehlen;
            try
            {
                Assert.True(lm.ChangeLanguage("en-US"));
                Assert.Equal("Title", lm.GetText("Form.Title"));
                Assert.False(lm.ChangeLanguage("fr-FR"));
                Assert.Equal("en-US", lm.CurrentLanguage.LanguageCode);
                // Only the successful change to en-US counts; the unknown code fires nothing.
                Assert.Equal(1, meldungen);
            }
            finally { lm.LanguageChanged -= zaehlen; }
        }

        // I1: without a German file the reload settles on English.
        [Fact]
        public void ReloadLanguages_OhneDeutschEnglisch()
        {
            Sprachen.Schreiben(mitDeutsch: false);
            Assert.Equal("en-US", LanguageManager.Instance.CurrentLanguage.LanguageCode);
            Assert.Single(LanguageManager.Instance.GetAvailableLanguages());
            // English has no "Nur.De" and there is no German file, so the key itself comes back.
            Assert.Equal("Nur.De", LanguageManager.Instance.GetText("Nur.De"));
            // German is restored because the following tests share the singleton and expect de-DE.
            Sprachen.Schreiben();
        }

        // I2: flags as base64 and back.
        [Fact]
        public void Flaggen_AlsBase64UndZurueck()
        {
            Sprachen.Schreiben();
            var lm = LanguageManager.Instance;
            Assert.Equal(lm.GetFlag("de-DE"), lm.GetCurrentFlag());
            // Width 3 identifies the English flag.
            Assert.Equal(3, LanguageManager.Base64ToImage(lm.GetFlag("en-US")).Width);
            Assert.Null(lm.GetFlag("fr-FR"));
            var bild = new Bitmap(5, 4);
            // A PNG round trip keeps the 5x4 size.
            Assert.Equal(new Size(5, 4), LanguageManager.Base64ToImage(LanguageManager.ImageToBase64(bild)).Size);
            // Space and "!" are not Base64 characters, so conversion fails and null is returned.
            Assert.Null(LanguageManager.Base64ToImage("kein Bild!"));
            Assert.Null(LanguageManager.ImageToBase64(null));
        }
    }

    public class LanguageHelperTests
    {
        // I3: the form's title, its controls' texts (also nested ones) and tooltips in Tag.
        [Fact]
        public void ApplyLanguageToForm_UebersetztTitelTexteUndTooltips()
        {
            Sprachen.Schreiben();
            var form = new Form { Text = "alt" };
            // There is no "Form.Gruppe.Text" key, so the group box keeps its own text.
            var gruppe = new GroupBox { Name = "Gruppe", Text = "Gruppe" };
            var knopf = new Button { Name = "Knopf", Text = "x" };
            // "Form.Leer.Text" exists, but the label's text is empty and so stays empty.
            var leer = new Label { Name = "Leer", Text = "" };
            var tipp = new ToolTip();
            // TextBox is not among the translated control types, but its tooltip is found through
            // the ToolTip in Tag.
            var feld = new TextBox { Name = "Feld", Tag = tipp };
            // The nested button still uses the form key, giving "Form.Knopf.Text" rather than a
            // key built from the group's name.
            gruppe.Controls.Add(knopf);
            form.Controls.AddRange(new Control[] { gruppe, leer, feld });
            LanguageHelper.ApplyLanguageToForm(form, "Form");
            Assert.Equal("Titel", form.Text);
            Assert.Equal("Speichern", knopf.Text);
            Assert.Equal("Gruppe", gruppe.Text);
            Assert.Equal("", leer.Text);
            Assert.Equal("Hilfe", tipp.GetToolTip(feld));

            LanguageHelper.SetLocalizedToolTip(tipp, knopf, "Nur.De");
            LanguageHelper.SetLocalizedToolTip(tipp, leer, "Fehlt");
            Assert.Equal("nur deutsch", tipp.GetToolTip(knopf));
            // No translation means SetToolTip is never called, so GetToolTip returns an empty
            // string.
            Assert.Equal("", tipp.GetToolTip(leer));
        }

        // I3: a localized question returns the user's answer.
        [Fact]
        public void ShowConfirmation_GibtDieAntwortZurueck()
        {
            Sprachen.Schreiben();
            using (Sprachen.Antworten(DialogResult.Yes))
                Assert.True(LanguageHelper.ShowConfirmation("Nur.De"));
            using (Sprachen.Antworten(DialogResult.No))
                Assert.False(LanguageHelper.ShowConfirmation("Nur.De"));
        }
    }

    public class LanguageSelectorTests
    {
        // I4: the selector shows the current flag, lists the languages on a click and switches.
        [Fact]
        public void Auswahl_WechseltSpracheUndFlagge()
        {
            Sprachen.Schreiben();
            var form = new Form();
            var auswahl = new UserControl_LanguageSelector();
            form.Controls.Add(auswahl);
            // Width 2 on the flag below shows the German flag from Schreiben was loaded at
            // construction.
            form.Show();
            var flagge = Feld<PictureBox>(auswahl, "_currentFlagPictureBox");
            var liste = Feld<ComboBox>(auswahl, "_comboBox");
            Assert.Equal(2, flagge.Image.Width);
            Assert.False(liste.Visible);

            // OnClick is protected, so reflection raises the picture box's Click event, which runs
            // OnFlagClick.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(flagge, new object[] { EventArgs.Empty });
            Assert.True(liste.Visible);
            // The order of items follows the manager's dictionary, so the codes are sorted before
            // comparing.
            Assert.Equal(new[] { "de-DE", "en-US" }, liste.Items.Cast<LanguageData>().Select(l => l.LanguageCode).OrderBy(c => c));
            // Setting SelectedItem raises SelectedIndexChanged. That calls ChangeLanguage, whose
            // event runs UpdateCurrentFlag, giving the 3-pixel English flag.
            liste.SelectedItem = liste.Items.Cast<LanguageData>().Single(l => l.LanguageCode == "en-US");
            Assert.Equal("en-US", LanguageManager.Instance.CurrentLanguage.LanguageCode);
            Assert.Equal(3, flagge.Image.Width);
            // Disposing the form disposes the selector, which unsubscribes it. German is then
            // restored for other tests.
            form.Dispose();
            LanguageManager.Instance.ChangeLanguage("de-DE");
        }

        static T Feld<T>(object ziel, string name) =>
            (T)ziel.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(ziel);
    }
}
