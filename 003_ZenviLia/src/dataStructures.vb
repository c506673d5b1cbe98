' ============================================================================
' JOINTABELLE ZUORDNUNG_ZENTRALTEXT_EBENE
' ============================================================================
Public Class ZuordnungZentraltextEntry
    ''' <summary>
    ''' Each row pairs one zentraltext_id with one ebene_id. Nothing in the class stops the same
    ''' pair from appearing twice in a list, so whoever builds the list must keep pairs unique.
    ''' </summary>
    Public Property zentraltext_id As Integer
    Public Property ebene_id As Integer
    Public Property lastchange_zuordnung_zentraltext As String
End Class

' ============================================================================
' JOINTABELLE BERECHTIGUNG_KUNDEN
' ============================================================================
Public Class BerechtigungKundenEntry
    ''' <summary>
    ''' Both ids are plain Integers that default to 0. A row whose ids were never set therefore
    ''' looks like a link between id 0 and id 0, not like an empty row.
    ''' </summary>
    Public Property berechtigung_id As Integer
    Public Property kunde_id As Integer
    Public Property lastchange_berechtigung_kunden As String
End Class

' ============================================================================
' HAUPTTABELLE KUNDE
' ============================================================================
Public Class KundeEntry
    ''' <summary>
    ''' kundennummer is a String kept apart from the Integer key kunde_id, so leading zeros or
    ''' non-digit characters in it stay as they are.
    ''' </summary>
    Public Property kunde_id As Integer
    Public Property name As String
    Public Property kundennummer As String
    Public Property lastchange_kunde As String
End Class

' ============================================================================
' HAUPTTABELLE EBENE
' ============================================================================
Public Class EbeneEntry
    ''' <summary>
    ''' Two groups of four Integers follow: alpha, r, g, b and ebene_alpha, ebene_r, ebene_g,
    ''' ebene_b. Because they are Integer and not Byte, values outside 0 to 255 are accepted here
    ''' without any error.
    ''' </summary>
    Public Property ebene_id As Integer
    Public Property internebezeichnung As String
    Public Property icon_id As Integer
    Public Property x As Integer
    Public Property y As Integer
    Public Property alpha As Integer
    Public Property r As Integer
    Public Property g As Integer
    Public Property b As Integer
    Public Property ebene_alpha As Integer
    Public Property ebene_r As Integer
    Public Property ebene_g As Integer
    Public Property ebene_b As Integer
    ''' <summary>
    ''' Every lastchange_ field in these classes holds text. Comparing two of them is a string
    ''' comparison, not a date comparison, unless the caller parses them first.
    ''' </summary>
    Public Property lastchange_ebene As String
End Class

' ============================================================================
' JOINTABELLE ZUORDNUNG_EBENE_EBENE
' ============================================================================
Public Class ZuordnungEbeneEbeneEntry
    ''' <summary>
    ''' Both columns hold Ebene ids, so each row links one Ebene to another Ebene. Nothing here
    ''' stops ebene_id and ref_ebene_id from being the same value.
    ''' </summary>
    Public Property ebene_id As Integer
    Public Property ref_ebene_id As Integer
    Public Property lastchange_zuordnung_ebene_ebene As String
End Class

' ============================================================================
' JOINTABELLE ZUORDNUNG_SELECTS_EBENE
' ============================================================================
Public Class ZuordnungSelectsEbeneEntry
    ''' <summary>
    ''' selects_id refers to a SelectsEntry and ref_ebene_id refers to an Ebene id, so each row ties
    ''' one Selects row to one Ebene.
    ''' </summary>
    Public Property selects_id As Integer
    Public Property ref_ebene_id As Integer
    Public Property lastchange_zuordnung_selects_ebene As String
End Class

' ============================================================================
' HAUPTTABELLE SELECTS
' ============================================================================
Public Class SelectsEntry
    ''' <summary>
    ''' SelectsEntry has the same display fields as EbeneEntry, but it is keyed by selects_id
    ''' instead of ebene_id and lists internebezeichnung last. Code that copies values between the
    ''' two types must be kept in step when either type gains a field.
    ''' </summary>
    Public Property selects_id As Integer
    Public Property x As Integer
    Public Property y As Integer
    Public Property alpha As Integer
    Public Property r As Integer
    Public Property g As Integer
    Public Property b As Integer
    Public Property icon_id As Integer
    Public Property ebene_alpha As Integer
    Public Property ebene_r As Integer
    Public Property ebene_g As Integer
    Public Property ebene_b As Integer
    Public Property lastchange_selects As String
    Public Property internebezeichnung As String
End Class

' ============================================================================
' JOINTABELLE ZUORDNUNG_DATEI_EBENE
' ============================================================================
Public Class ZuordnungDateiEbeneEntry
    Public Property datei_id As Integer
    Public Property ebene_id As Integer
    Public Property lastchange_zuordnung_datei_ebene As String
End Class

' ============================================================================
' HAUPTTABELLE DATEI
' ============================================================================
Public Class DateiEntry
    Public Property datei_id As Integer
    Public Property dateiname As String
    Public Property dateiart As String
    ''' <summary>
    ''' size is an Integer, so its largest value is 2,147,483,647. A bigger file size cannot be
    ''' stored in this property.
    ''' </summary>
    Public Property size As Integer
    Public Property format As String
    Public Property lastchange_datei As String
    Public Property zeichnungsnummer As String
    ''' <summary>
    ''' dateivorhanden is a String and not a Boolean, so any check on it compares text.
    ''' </summary>
    Public Property dateivorhanden As String
End Class

' ============================================================================
' HAUPTTABELLE ZENTRALTEXT
' ============================================================================
Public Class ZentraltextEntry
    Public Property zentraltext_id As Integer
    Public Property sprache As String
    Public Property inhalt As String
    Public Property format As String
    Public Property lastchange_zentraltext As String
End Class

' ============================================================================
' HAUPTTABELLE BERECHTIGUNG
' ============================================================================
Public Class BerechtigungEntry
    Public Property berechtigung_id As Integer
    Public Property ebene_id As Integer
    ''' <summary>
    ''' Both permission flags are Strings and not Booleans. Code that reads them must compare
    ''' against the exact text values used in the data.
    ''' </summary>
    Public Property BerechtigungErforderlich As String
    Public Property BerechtigungTechnikerErforderlich As String
    Public Property lastchange_berechtigung As String ' Änderungsdatum
End Class

' ============================================================================
' JOINTABELLE ZUORDNUNG_DATEI_SELECTS_CONTENT
' ============================================================================
Public Class ZuordnungDateiSelectsContentEntry
    ''' <summary>
    ''' One selects_content_id can show up in several rows with different datei_id values, which
    ''' lets a single content entry reach more than one file.
    ''' </summary>
    Public Property selects_content_id As Integer
    Public Property datei_id As Integer
    Public Property lastchange_zuordnung_datei_selects_content As String
End Class

' ============================================================================
' HAUPTTABELLE SELECTS_CONTENT
' ============================================================================
Public Class SelectsContentEntry
    ''' <summary>
    ''' selects_id ties each content entry to exactly one SelectsEntry.
    ''' </summary>
    Public Property selects_content_id As Integer
    Public Property selects_id As Integer
    Public Property name As String
    Public Property lastchange_selects_content As String
End Class

' ============================================================================
' SYNC-DELETIONS DATENSTRUKTUREN
' ============================================================================
Public Class SyncDeletion
    Public Property id As Long
    Public Property table_name As String
    Public Property pk_column As String
    ''' <summary>
    ''' pk_value is typed Object because table_name can name any table, each with its own key.
    ''' Callers must convert it before comparing it with Integer keys such as kunde_id.
    ''' </summary>
    Public Property pk_value As Object
    Public Property deleted_at As String
    Public Property deleted_by As String
    ''' <summary>
    ''' processed defaults to False, so an entry built without setting it counts as unprocessed.
    ''' </summary>
    Public Property processed As Boolean
    Public Property processed_at As String
End Class

Public Class SyncDeletionsApiResponse
    Public Property success As Boolean
    Public Property message As String
    ''' <summary>
    ''' deletions and tabelle_sync_deletions have the same type, List(Of SyncDeletion). Either one
    ''' stays Nothing unless it is filled, so a reader must handle Nothing for each before
    ''' iterating.
    ''' </summary>
    Public Property deletions As List(Of SyncDeletion)
    Public Property tabelle_sync_deletions As List(Of SyncDeletion)
    Public Property count As Integer
    Public Property count_total As Integer
    ''' <summary>
    ''' after_id is a Long, the same type as SyncDeletion.id, so values can be compared without
    ''' narrowing.
    ''' </summary>
    Public Property after_id As Long
    Public Property verarbeitungszeit_direkt As Double
    Public Property debug As DebugInfo
End Class
