Public Class Class_sync_deletions_test
    Dim apiKey As String
    Dim database As Class_sqli
    Private baseUrl As String = "https://sync.example/api.php"


    ' Pfad zur Datei für die letzte Löschung-ID
    Private lastProcessedIdFile As String

    Public Sub New(key As String, db As Class_sqli)

        apiKey = key
        database = db
        ' Each licence key gets its own folder, so switching keys never reuses another licence's
        ' position. The key becomes a path segment, so a key that is Nothing or holds invalid path
        ' characters makes the constructor throw.
        Dim folderPath As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex", key)
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If

        ' Initialisiere die Datei für die letzte Löschung-ID
        lastProcessedIdFile = System.IO.Path.Combine(folderPath, "last_deletion_id.txt")

    End Sub

    ''' <summary>
    ''' Methode für die Verarbeitung der gelöschten Einträge
    ''' </summary>
    Public Function ProcessDeletions() As Boolean
        ' Any exception is reduced to False. The caller gets no details about what failed.
        Try
            ' 1. Ruf die letzte verarbeitete Löschung_id ab
            Dim lastProcessedId As Long = GetLastProcessedId()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Methode zur Abfrage der letzten verarbeiteten Löschung_id
    ''' </summary>
    Private Function GetLastProcessedId() As Long
        ' A read failure, such as a locked or inaccessible file, also yields 0 instead of stopping
        ' the sync. Processing then starts again from the beginning.
        Try
            If System.IO.File.Exists(lastProcessedIdFile) Then
                Dim content As String = System.IO.File.ReadAllText(lastProcessedIdFile).Trim()
                ' TryParse only checks the text. The value is parsed again below, and trimming
                ' first means a trailing newline in the file is still accepted. Non-numeric text,
                ' or a number outside the Long range, falls through to 0.
                If Long.TryParse(content, Nothing) Then
                    Return Convert.ToInt64(content)
                End If
            End If
            Return 0  ' Wenn die Datei nicht existiert oder der Inhalt ungültig ist, beginne bei 0
        Catch ex As Exception
            Return 0  ' Fehlerbehandlung: Beginne bei 0, wenn ein Fehler auftritt
        End Try
    End Function


End Class

''' <summary>
''' Klasse für Deserialisierung der API-Antwort
''' </summary>
Public Class ApiResponse
    ''' <summary>
    ''' Property names must match the reply's field names for Newtonsoft.Json to fill them. Fields
    ''' missing from a reply stay Nothing, 0 or False.
    ''' </summary>
    Public Property licens As LicensInfo
    ''' <summary>
    ''' The reply sends this as a JSON object, so each of its member names becomes a dictionary key.
    ''' </summary>
    Public Property lastchanges As Dictionary(Of String, LastChangeInfo)  ' Angepasst auf Dictionary
    Public Property table_count As Integer
    Public Property success As Boolean
    Public Property info As String
    Public Property verarbeitungszeit_direkt As Double
    Public Property debug As DebugInfo
    Public Property count_total As Integer
    Public Property tabelle_changelog As List(Of ChangelogEntry)
    Public Property tabelle_licens As List(Of LicensInfo)
    Public Property tabelle_hinweis As List(Of HinweisInfo)
    Public Property tabelle_hinweis_ok As List(Of HinweisOkEntry)
    Public Property tabelle_icon As List(Of IconEntry)
    Public Property tabelle_text As List(Of TextEntry)
    Public Property tabelle_zuordnung_zentraltext As List(Of ZuordnungZentraltextEntry)
    Public Property tabelle_berechtigung_kunden As List(Of BerechtigungKundenEntry)
    Public Property tabelle_kunde As List(Of KundeEntry)
    Public Property tabelle_ebene As List(Of EbeneEntry)
    Public Property tabelle_zuordnung_ebene_ebene As List(Of ZuordnungEbeneEbeneEntry)
    Public Property tabelle_zuordnung_selects_ebene As List(Of ZuordnungSelectsEbeneEntry)
    Public Property tabelle_selects As List(Of SelectsEntry)
    Public Property tabelle_zuordnung_datei_ebene As List(Of ZuordnungDateiEbeneEntry)
    Public Property tabelle_datei As List(Of DateiEntry)
    Public Property tabelle_zentraltext As List(Of ZentraltextEntry)
    Public Property tabelle_berechtigung As List(Of BerechtigungEntry)
    Public Property tabelle_zuordnung_datei_selects_content As List(Of ZuordnungDateiSelectsContentEntry)
    Public Property tabelle_selects_content As List(Of SelectsContentEntry)
    Public Property position As Integer
    Public Property limit As Integer
    Public Property tabelle As String
    Public Property count As Integer
End Class

''' <summary>
''' Klasse für Debug-Informationen
''' </summary>
Public Class DebugInfo
    Public Property sqlcount As String
    Public Property count As String
    Public Property sql As String
End Class

''' <summary>
''' Klasse für einzelne Einträge in der Tabelle 'tabelle_changelog'
''' </summary>
Public Class ChangelogEntry
    Public Property changelog_id As Integer
    Public Property datetime As String
    Public Property licens_id As Integer
    ''' <summary>
    ''' The reply must send this field as a JSON string. A nested object here would make
    ''' deserialisation fail, and the contents have to be parsed separately.
    ''' </summary>
    Public Property json As String
    Public Property lastchange_changelog As String
End Class

''' <summary>
''' Klasse für einzelne Einträge in der Tabelle 'hinweis_ok'
''' </summary>
Public Class HinweisOkEntry
    Public Property hinweis_ok_id As Integer
    Public Property hinweis_id As Integer
    Public Property license_id As Integer
    Public Property datetime As String
    Public Property lastchange_hinweis_ok As String
End Class

''' <summary>
''' Klasse für einzelne Einträge in der Tabelle 'icon'
''' </summary>
Public Class IconEntry
    Public Property icon_id As Integer
    Public Property dateiname As String
    Public Property dateiart As String
    Public Property size As Integer
    Public Property dateivorhanden As String
    Public Property lastchange_icon As String
End Class

''' <summary>
''' Klasse für einzelne Einträge in der Tabelle 'text'
''' </summary>
Public Class TextEntry
    Public Property text_id As Integer
    Public Property inhalt As String
    Public Property format As String
    Public Property art As String
    Public Property sprache As String
    Public Property ref_id As Integer
    Public Property lastchange_text As String
End Class

''' <summary>
''' Klasse für Lizenzinformationen
''' </summary>
Public Class LicensInfo
    Public Property licens_id As Integer
    Public Property kunde_id As Integer
    ''' <summary>
    ''' Long, so serial numbers beyond the Integer range still deserialise.
    ''' </summary>
    Public Property serialnumber As Long
    Public Property admin As String
    Public Property techniker As String
    Public Property ausgabename As String
    Public Property email As String
    Public Property lastchange_licens As String
    Public Property date_lastseen As String
    Public Property name As String
    Public Property hinweis As HinweisInfo
End Class

''' <summary>
''' Klasse für Hinweis-Informationen
''' </summary>
Public Class HinweisInfo
    Public Property hinweis_id As Integer
    Public Property gueltig_ab As String
    Public Property text_de As String
    Public Property text_gb As String
    Public Property lastchange_hinweis As String
    Public Property ok As Boolean
End Class

''' <summary>
''' Klasse für Lastchange-Informationen
''' </summary>
Public Class LastChangeInfo
    Public Property table As String
    Public Property lastchange_column As String
    Public Property max_lastchange As String
    Public Property sql As String
    Public Property info As String
End Class
