Imports System.Runtime.Serialization

Imports IxmeTo

''' <summary>
''' Wraps a CodeMeter session that must see at least one USB box; the constructor raises
''' ErrorNostick otherwise, and GetKey then reads the serial number of each box found.
''' </summary>
Public Class Wibu
    ''' <summary>
    ''' The three CodeMeter fields are assigned only on the non-debug path, so they stay Nothing
    ''' whenever a debugger is attached.
    ''' </summary>
    Friend cmApi As CodeMeter.Api
    Friend hcmse As CodeMeter.HCMSysEntry
    Friend cmAcc As CodeMeter.CmAccess2

    ' === DEBUG-LIZENZ ZUM TESTEN ===
    Private Const DEBUG_LICENSE As String = "6128922"  ' ← Diese Lizenz wird im Debug-Modus verwendet

    Private _isDebugMode As Boolean = False

    Public ReadOnly Property IsDebugMode As Boolean
        Get
            Return _isDebugMode
        End Get
    End Property

    Public Sub New()


        ' Prüfe, ob Debugger angeschlossen ist (d.h. Visual Studio läuft)
        If Debugger.IsAttached Then
            ' Returning here skips every CodeMeter call, which is why GetKey checks this flag
            ' before touching cmApi or hcmse.
            _isDebugMode = True
            MsgBox("⚠ DEBUG-MODUS: Kein WIBU-Stick erforderlich." & vbNewLine &
                   "Verwende Lizenz: " & DEBUG_LICENSE, MsgBoxStyle.Exclamation, "Debug-Modus aktiv")
            Return  ' Frühzeitig zurückkehren → kein Zugriff auf cmApi, keine Ausnahme
        End If

        ' === Normale Initialisierung (nur bei echter Ausführung) ===
        cmApi = New CodeMeter.Api
        cmAcc = New CodeMeter.CmAccess2
        cmAcc.Ctrl = CodeMeter.CmAccess.Option.UserLimit
        cmAcc.FirmCode = 0
        cmAcc.ProductCode = 0
        ' The handle returned here is what every later CmGetBoxes call is made against.
        hcmse = cmApi.CmAccess2(CodeMeter.CmAccessOption.Local, cmAcc)

        Try
            Dim message As String = LanguageManager.Instance.GetText("Class_Wibu.Message.NoLicenseStick", "No Licensestick found.")
            ' A Nothing result and an empty list are handled the same way: the shared localized
            ' message is shown and ErrorNostick is thrown.
            If IsNothing(cmApi.CmGetBoxes(hcmse, CodeMeter.CmGetBoxesOption.Usb)) Then
                MsgBox(message)
                Throw New ZenviLia.ErrorNostick(message)
            End If
            If cmApi.CmGetBoxes(hcmse, CodeMeter.CmGetBoxesOption.Usb).Count = 0 Then
                MsgBox(message)
                Throw New ZenviLia.ErrorNostick(message)
            End If
        Catch ex As NullReferenceException
            Dim message1 As String = LanguageManager.Instance.GetText("Class_Wibu.Message.NotInstalled", "Wibu nicht installiert?")
            MsgBox(message1)
            Throw New ZenviLia.ErrorNostick(message1)
        End Try
    End Sub

    Public Function GetKey() As String()
        ' Im Debug-Modus: direkt Lizenz zurückgeben
        If _isDebugMode Then
            Return New String() {DEBUG_LICENSE}
        End If


        ' The array starts with one slot, and ReDim Preserve makes it index+1 long on each pass,
        ' so three boxes give three serials; with no boxes the loop is skipped and one Nothing
        ' element is returned.
        Dim serials(0) As String
        Try

            For index As Integer = 0 To cmApi.CmGetBoxes(hcmse, CodeMeter.CmGetBoxesOption.Usb).Count - 1
                ' The box list is requested again on each pass rather than kept from the loop
                ' bound.
                Dim box As CodeMeter.CmBoxInfo = cmApi.CmGetBoxes(hcmse, CodeMeter.CmGetBoxesOption.Usb)(index)
                ReDim Preserve serials(index)
                serials(index) = box.SerialNumber
            Next

        Catch ex As Exception

            Throw New ZenviLia.ErrorNostick("Unbekannter Fehler", ex)

        End Try

        Return serials

    End Function
End Class

''' <summary>
''' Carries the no-stick messages above; each constructor forwards to Exception, including the
''' protected serialization one.
''' </summary>
<Serializable>
Friend Class ErrorNostick
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
