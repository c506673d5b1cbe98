' Holds the program's data shapes as nested value-type structures. The root Daten groups a licence
' with its notice, several Long-keyed dictionaries (selects, buttons, documents, icons, customers,
' central texts), a timestamp and a version string. Text that is shown to users is kept in both
' German and English through Daten_text, and GetLng picks one of the two by a language code.
' Translate and Standabfrage are separate shapes: a list of translated texts with a response time,
' and a point in time paired with a licence.
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports Microsoft.VisualBasic.ApplicationServices

Public Class Strukturen
    ''' <summary>
    ''' Recognises only the codes "de" and "gb" and returns the matching field, for example "gb"
    ''' gives text.lng_gb. Any other code gives Nothing, and so does a Nothing code, because Visual
    ''' Basic compares it as an empty string.
    ''' </summary>
    Public Shared Function GetLng(sprache As String, text As Daten_text) As String
        If sprache = "de" Then
            GetLng = text.lng_de
        ElseIf sprache = "gb" Then
            GetLng = text.lng_gb
        Else
            GetLng = Nothing
        End If
    End Function

    ''' <summary>
    ''' Daten is a structure, so assigning it copies the fields. Its dictionaries are reference
    ''' types, though, so a copy and the original share the same collections. In a default instance
    ''' each dictionary is Nothing until a caller creates it.
    ''' </summary>
    Public Structure Daten
        Dim zeitpunkt As DateTime
        Dim licens As Daten_licens_direct
        Dim kunde As String
        Dim selects As Dictionary(Of Long, Daten_selecteintraege)
        Dim buttons As Dictionary(Of Long, Daten_eintraege)
        Dim dokumente As Dictionary(Of Long, Daten_dokumente)
        Dim icons As Dictionary(Of Long, Daten_icon)
        Dim kunden As Dictionary(Of Long, Daten_Kunden)
        Dim zentraltexte As Dictionary(Of Long, Daten_zentraltexte)
        Dim version As String
    End Structure
    ''' <summary>
    ''' Has the same fields as Daten_licens plus a single notice.
    ''' </summary>
    Public Structure Daten_licens_direct
        Dim licens_id As Long
        Dim serialnumber As String
        Dim admin As String
        Dim techniker As String
        Dim ausgabename As String
        Dim email As String
        Dim hinweis As Daten_licens_hinweis
    End Structure
    ''' <summary>
    ''' ok is a plain flag that is stored next to the notice, and gueltig_ab is its start time.
    ''' Neither is checked here.
    ''' </summary>
    Public Structure Daten_licens_hinweis
        Dim hinweis_id As Long
        Dim gueltig_ab As DateTime
        Dim text_de As String
        Dim text_gb As String
        Dim ok As Boolean
    End Structure
    ''' <summary>
    ''' The shape that customers keep in their lizenzen list. Unlike Daten_licens_direct, it carries
    ''' no notice.
    ''' </summary>
    Public Structure Daten_licens
        Dim licens_id As Long
        Dim serialnumber As String
        Dim admin As String
        Dim techniker As String
        Dim ausgabename As String
        Dim email As String
    End Structure
    ''' <summary>
    ''' alpha, r, g and b are colour channels stored as Integer with no range check. Nothing here
    ''' keeps them within 0 to 255.
    ''' </summary>
    Public Structure Daten_oneselect
        Dim alpha As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim options As Dictionary(Of Long, Daten_oneselect_options)
        Dim ebenen As List(Of Long)
        Dim icon As Long
        Dim internebezeichnung As String
        Dim text1 As Daten_text
        Dim text2 As Daten_text
    End Structure
    Public Structure Daten_dokumente
        Dim name As Daten_textformat
        Dim id As Long
        Dim dateiname As String
        Dim dateiart As String
        Dim size As Integer
        Dim ref As List(Of Long)
    End Structure
    Public Structure Daten_zentraltexte
        Dim zentraltext_id As Long
        Dim sprache As Daten_zentraltexte_sprache
        Dim ref As List(Of Long)
    End Structure
    ''' <summary>
    ''' Holds exactly one content entry per supported language, matching the de and gb pair in
    ''' Daten_text.
    ''' </summary>
    Public Structure Daten_zentraltexte_sprache
        Dim de As Daten_zentraltexte_inhalt
        Dim gb As Daten_zentraltexte_inhalt
    End Structure
    Public Structure Daten_zentraltexte_inhalt
        Dim zentraltext_id As Long
        Dim sprache As String
        Dim inhalt As String
        Dim format As Daten_textformat
        Dim lastchange_text As DateTime
    End Structure
    Public Structure Daten_icon
        Dim name As Daten_textformat
        Dim id As Long
        Dim dateiname As String
        Dim dateiart As String
        Dim size As Integer
    End Structure
    Public Structure Daten_Rechte
        Dim berechtigung_id As Long
        Dim BerechtigungErforderlich As String
        Dim BerechtigungTechnikerErforderlich As String
        Dim kunden_ids As List(Of Long)
    End Structure
    Public Structure Daten_Kunden
        Dim kunde_id As Long
        Dim name As String
        Dim kundennummer As String
        Dim lizenzen As List(Of Daten_licens)
        Dim delete As Boolean
    End Structure
    ''' <summary>
    ''' Gathers one level's own entry together with lists of its buttons, documents and selects,
    ''' rather than keys into the dictionaries of Daten.
    ''' </summary>
    Public Structure Daten_einzelebene
        Dim id As Long
        Dim ebene As Daten_eintraege
        Dim buttons As List(Of Daten_eintraege)
        Dim dokumente As List(Of Daten_dokumente)
        Dim selects As List(Of Daten_selecteintraege)
    End Structure
    Public Structure Daten_oneselect_options
        Dim text As Daten_text
        Dim dateien As List(Of Long)
    End Structure
    Public Structure Daten_selecteintraege
        Dim oneselect As Daten_oneselect
    End Structure
    Public Structure Daten_eintraege
        Dim name As Daten_text
        Dim id As Long
        Dim ref As List(Of Long)
        Dim format As Daten_eintrag_format
        Dim ebene As Daten_ebene
        Dim ebenentexte As List(Of Daten_textformat)
        Dim rechte As Daten_Rechte
    End Structure
    Public Structure Daten_eintrag_format
        Dim alpha As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim text1 As Daten_textformat
        Dim text2 As Daten_textformat
        Dim icon As Long
        Dim internebezeichnung As String
    End Structure
    Public Structure Daten_ebene
        Dim alpha As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
    End Structure
    ''' <summary>
    ''' Font is a reference type, so copies of this structure share the same Font object.
    ''' </summary>
    Public Structure Daten_textformat
        Dim schrift As System.Drawing.Font
        Dim schriftfarbe As System.Drawing.Color
        Dim text As Daten_text
        Dim x As Integer
        Dim y As Integer
    End Structure
    Public Structure Daten_text
        Dim lng_de As String
        Dim lng_gb As String
    End Structure
    ''' <summary>
    ''' The translations array is Nothing in a default instance.
    ''' </summary>
    Public Structure Translate
        Dim translations() As Translate_translations
        Dim responstime As Long
    End Structure
    Public Structure Translate_translations
        Dim detected_source_language As String
        Dim text As String
    End Structure
    ''' <summary>
    ''' Pairs a point in time with the licence it applies to.
    ''' </summary>
    Public Structure Standabfrage
        Dim stand As DateTime
        Dim licens As Daten_licens_direct
    End Structure
End Class
