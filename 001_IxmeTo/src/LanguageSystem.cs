using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace IxmeTo
{
    // Singleton-Klasse für die Verwaltung der Sprachen
    public class LanguageManager
    {
        private static LanguageManager _instance;

        private Dictionary<string, LanguageData> _availableLanguages;
        private LanguageData _currentLanguage;
        private LanguageData _fallbackLanguage;
        private string _languageFilePath;

        // Singleton-Implementierung
        public static LanguageManager Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new LanguageManager();
                }
                return _instance;
            }
        }

        // Event wird ausgelöst, wenn sich die Sprache ändert
        public event EventHandler LanguageChanged;

        // Konstruktor für die Singleton-Instanz
        private LanguageManager()
        {
            // The dictionary must exist before LoadAvailableLanguages runs. The fallback and
            // current language are chosen only after loading, because both are looked up in it.
            _availableLanguages = new Dictionary<string, LanguageData>();

            // Standardpfad für Sprachdateien
            _languageFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles");

            // Verzeichnis erstellen, falls es nicht existiert
            if (!Directory.Exists(_languageFilePath))
            {
                Directory.CreateDirectory(_languageFilePath);
            }

            // Verfügbare Sprachen laden
            LoadAvailableLanguages();

            // Fallback-Sprache setzen (normalerweise Englisch)
            if (_availableLanguages.ContainsKey("en-US"))
            {
                _fallbackLanguage = _availableLanguages["en-US"];
            }

            // Standardsprache setzen (versuchen wir, Deutsch zu verwenden)
            if (_availableLanguages.ContainsKey("de-DE"))
            {
                // Default choice: de-DE first, then en-US. If neither file exists,
                // _currentLanguage stays null and GetText returns keys unchanged.
                _currentLanguage = _availableLanguages["de-DE"];
            }
            else if (_fallbackLanguage != null)
            {
                _currentLanguage = _fallbackLanguage;
            }
        }

        // Alle verfügbaren Sprachen laden
        private void LoadAvailableLanguages()
        {
            try
            {
                if (!Directory.Exists(_languageFilePath))
                {
                    return;
                }

                // Alle JSON-Dateien im Sprachverzeichnis durchsuchen
                var languageFiles = Directory.GetFiles(_languageFilePath, "*.json");

                foreach (var filePath in languageFiles)
                {
                    try
                    {
                        var json = File.ReadAllText(filePath);
                        var languageData = JsonConvert.DeserializeObject<LanguageData>(json);

                        // Entries without a LanguageCode are ignored. When two files share a code,
                        // the first one read wins. Directory.GetFiles does not guarantee an order,
                        // so which duplicate is kept is not fixed.
                        if (languageData != null && !string.IsNullOrEmpty(languageData.LanguageCode) &&
                            !_availableLanguages.ContainsKey(languageData.LanguageCode))
                        {
                            _availableLanguages.Add(languageData.LanguageCode, languageData);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Each file has its own catch, so an unreadable or malformed file is only
                        // logged and the remaining files still load.
                        Console.WriteLine($"Fehler beim Laden der Sprachdatei {filePath}: {ex.Message}");
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Fehler beim Laden der Sprachdateien: {ex.Message}");
            }
        }

        // Liste der verfügbaren Sprachen abrufen
        public List<LanguageData> GetAvailableLanguages()
        {
            return _availableLanguages.Values.ToList();
        }

        // Aktuelle Sprachdaten abrufen
        public LanguageData CurrentLanguage => _currentLanguage;

        // Sprache ändern
        public bool ChangeLanguage(string languageCode)
        {
            // A null code makes Dictionary.ContainsKey throw ArgumentNullException. An unknown
            // code returns false and leaves the language unchanged.
            if (_availableLanguages.ContainsKey(languageCode))
            {
                _currentLanguage = _availableLanguages[languageCode];
                // The event fires on every successful call, including when the code equals the
                // language already active.
                LanguageChanged?.Invoke(this, EventArgs.Empty);
                return true;
            }
            return false;
        }

        // Text in aktueller Sprache abrufen
        public string GetText(string key)
        {
            if (_currentLanguage == null)
            {
                return key;
            }

            // Lookup order is the current language, then en-US, then the key itself. The second
            // lookup is skipped when the current language is already en-US, because the fallback
            // would search the same texts again. Missing keys and empty strings are both treated
            // as "not found".
            var text = _currentLanguage.GetText(key);

            // Fallback auf Englisch, falls der Schlüssel in der aktuellen Sprache nicht gefunden wird
            if (string.IsNullOrEmpty(text) && _fallbackLanguage != null && _currentLanguage.LanguageCode != "en-US")
            {
                text = _fallbackLanguage.GetText(key);
            }

            // Wenn immer noch nicht gefunden, den Schlüssel selbst zurückgeben
            return string.IsNullOrEmpty(text) ? key : text;
        }

        // Text mit Fallback-Wert zurückgeben
        public string GetText(string key, string defaultValue)
        {
            var text = GetText(key);
            // A miss is detected by GetText returning the key itself. A translation whose text
            // equals its own key is therefore also replaced by defaultValue.
            return text == key ? defaultValue : text;
        }

        // Flagge der aktuellen Sprache als Base64 abrufen
        public string GetCurrentFlag()
        {
            if (_currentLanguage != null)
            {
                return _currentLanguage.FlagBase64;
            }
            return null;
        }

        // Flagge für eine bestimmte Sprache abrufen
        public string GetFlag(string languageCode)
        {
            // An unknown code returns null, as does a language whose file has no flag.
            if (_availableLanguages.ContainsKey(languageCode))
            {
                return _availableLanguages[languageCode].FlagBase64;
            }
            return null;
        }

        // Base64-String in Bitmap konvertieren
        public static Bitmap Base64ToImage(string base64String)
        {
            if (string.IsNullOrEmpty(base64String))
            {
                return null;
            }

            try
            {
                // Invalid Base64 or bytes that are not an image throw here. Both are caught, and
                // the caller gets null. GDI+ needs the stream for the whole life of the bitmap,
                // so it is left open.
                byte[] bytes = Convert.FromBase64String(base64String);
                MemoryStream ms = new MemoryStream(bytes);
                return new Bitmap(ms);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Fehler beim Konvertieren von Base64 zu Bild: {ex.Message}");
                return null;
            }
        }

        // Bitmap in Base64-String konvertieren
        public static string ImageToBase64(Bitmap image)
        {
            if (image == null)
            {
                return null;
            }

            try
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    // The image is always re-encoded as PNG, whatever its source format was.
                    image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    return Convert.ToBase64String(ms.ToArray());
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Fehler beim Konvertieren von Bild zu Base64: {ex.Message}");
                return null;
            }
        }

        // Sprachdateien neu laden (z.B. nach Änderungen)
        public void ReloadLanguages()
        {
            // The dictionary is emptied before reloading. If no file loads, it stays empty, but
            // _currentLanguage and _fallbackLanguage still hold the objects from the previous
            // load.
            _availableLanguages.Clear();
            LoadAvailableLanguages();

            // Fallback-Sprache setzen
            if (_availableLanguages.ContainsKey("en-US"))
            {
                // If en-US is no longer present, the previous fallback object is kept.
                _fallbackLanguage = _availableLanguages["en-US"];
            }

            // Aktuelle Sprache prüfen und ggf. aktualisieren
            if (_currentLanguage != null && _availableLanguages.ContainsKey(_currentLanguage.LanguageCode))
            {
                // The current language is re-fetched by code so it points to the freshly loaded
                // object. LanguageChanged is not raised here, so subscribers are not refreshed by
                // a reload.
                _currentLanguage = _availableLanguages[_currentLanguage.LanguageCode];
            }
            else if (_availableLanguages.ContainsKey("de-DE"))
            {
                _currentLanguage = _availableLanguages["de-DE"];
            }
            else if (_fallbackLanguage != null)
            {
                _currentLanguage = _fallbackLanguage;
            }
        }
    }
}

namespace IxmeTo
{
    public class LanguageData
    {
        private string _LanguageCode;

        private string _LanguageName;

        private string _FlagBase64;

        private Dictionary<string, string> _Texts;

        // Sprachcode (z.B. "de-DE", "en-US")
        public string LanguageCode
        {
            get => _LanguageCode;
            set => _LanguageCode = value;
        }

        // Name der Sprache in der jeweiligen Sprache (z.B. "Deutsch", "English")
        public string LanguageName
        {
            get => _LanguageName;
            set => _LanguageName = value;
        }

        // Flagge als Base64-String
        public string FlagBase64
        {
            get => _FlagBase64;
            set => _FlagBase64 = value;
        }

        // Übersetzungen als Dictionary (Schlüssel -> Übersetzung)
        public Dictionary<string, string> Texts
        {
            get => _Texts;
            set => _Texts = value;
        }

        public LanguageData()
        {
            Texts = new Dictionary<string, string>();
        }

        // Einen Text nach Schlüssel abrufen
        public string GetText(string key)
        {
            // A null key makes ContainsKey throw ArgumentNullException. An unknown key returns
            // null, which LanguageManager treats as "not found".
            if (Texts.ContainsKey(key))
            {
                return Texts[key];
            }
            return null;
        }

        // Einen Text hinzufügen oder aktualisieren
        public void SetText(string key, string value)
        {
            if (Texts.ContainsKey(key))
            {
                Texts[key] = value;
            }
            else
            {
                Texts.Add(key, value);
            }
        }
    }
}

namespace IxmeTo
{
    // Hilfsmethoden zur Vereinfachung der Verwendung des Sprachsystems
    public static class LanguageHelper
    {
        // Form mit übersetzten Texten versehen
        public static void ApplyLanguageToForm(Form form, string formKey)
        {
            // Formtitel übersetzen
            var titleKey = $"{formKey}.Title";
            // Example key: "MainForm.Title". The designer text is passed as the default, so the
            // title stays unchanged when no translation exists.
            form.Text = LanguageManager.Instance.GetText(titleKey, form.Text);

            // Alle Controls im Formular rekursiv durchgehen
            ApplyLanguageToControls(form.Controls, formKey);
        }

        // Rekursive Methode zum Anwenden von Übersetzungen auf Controls
        private static void ApplyLanguageToControls(Control.ControlCollection controls, string formKey)
        {
            foreach (Control control in controls)
            {
                // Übersetzungsschlüssel für das aktuelle Control erstellen
                // Hier gehen wir von einer Namenskonvention aus: "FormKey.ControlName.Property"
                // Beispiel: "MainForm.BtnSave.Text"
                if (control is Button || control is Label || control is CheckBox || control is RadioButton || control is GroupBox)
                {
                    // Example: a button named BtnSave on form key "MainForm" looks up
                    // "MainForm.BtnSave.Text".
                    var textKey = $"{formKey}.{control.Name}.Text";
                    // The text is replaced only when a translation exists and the control already
                    // shows non-empty text. Controls with empty text stay empty.
                    var translatedText = LanguageManager.Instance.GetText(textKey);

                    // Nur setzen, wenn eine Übersetzung gefunden wurde
                    if (translatedText != textKey && !string.IsNullOrEmpty(control.Text))
                    {
                        control.Text = translatedText;
                    }
                }

                // ToolTip übersetzen, falls vorhanden
                if (control.Tag != null && control.Tag is ToolTip)
                {
                    // A tooltip is only found when a ToolTip instance was stored in the control's
                    // Tag. Its key uses ".Tooltip" instead of ".Text".
                    var toolTip = (ToolTip)control.Tag;
                    var tooltipKey = $"{formKey}.{control.Name}.Tooltip";
                    var translatedTooltip = LanguageManager.Instance.GetText(tooltipKey);

                    if (translatedTooltip != tooltipKey)
                    {
                        toolTip.SetToolTip(control, translatedTooltip);
                    }
                }

                // Rekursiv für alle Child-Controls
                if (control.Controls.Count > 0)
                {
                    // Child controls keep the form key, not their parent's name. Names must
                    // therefore be distinct within the form, or two controls share one key.
                    ApplyLanguageToControls(control.Controls, formKey);
                }
            }
        }

        // Übersetzte ToolTip-Nachrichten erstellen
        public static void SetLocalizedToolTip(ToolTip tooltip, Control control, string key)
        {
            var tooltipText = LanguageManager.Instance.GetText(key);
            if (tooltipText != key)
            {
                tooltip.SetToolTip(control, tooltipText);
            }
        }

        // Meldung mit übersetztem Text und Titel anzeigen
        public static DialogResult ShowLocalizedMessage(string messageKey, string titleKey, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            // The key doubles as the default, so a missing translation shows the raw key in the
            // dialog.
            var messageText = LanguageManager.Instance.GetText(messageKey, messageKey);
            var titleText = LanguageManager.Instance.GetText(titleKey, titleKey);

            return MessageBox.Show(messageText, titleText, buttons, icon);
        }

        // Vereinfachte Methode für Fehlermeldungen
        public static void ShowError(string messageKey, string titleKey = "Message.Error.General")
        {
            ShowLocalizedMessage(messageKey, titleKey, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
        // Erfolgsmeldung
        public static void ShowSuccess(string messageKey)
        {
            ShowLocalizedMessage(messageKey, "Common.Success", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        // Ja/Nein-Abfrage
        public static bool ShowConfirmation(string messageKey, string titleKey = "Common.Confirmation")
        {
            return ShowLocalizedMessage(messageKey, titleKey, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }

    }


}
