' Stand-in for the CodeMeter dongle runtime (a device that is not on this machine).
' It holds only the members that Class_Wibu calls, and it never finds a box, so the
' licence check at start always ends with "No Licensestick found.".
' Its types lie in the root namespace CodeMeter.
Public Enum CmAccessOption
    Local
End Enum

Public Enum CmGetBoxesOption
    Usb
End Enum

Public Class CmAccess
    Public Enum [Option]
        UserLimit
    End Enum
End Class

Public Class CmAccess2
    Public Property Ctrl As CmAccess.Option
    Public Property FirmCode As UInteger
    Public Property ProductCode As UInteger
End Class

Public Class HCMSysEntry
End Class

Public Class CmBoxInfo
    Public Property SerialNumber As UInteger
End Class

Public Class Api
    Public Function CmAccess2(accessOption As CmAccessOption, access As CmAccess2) As HCMSysEntry
        Return New HCMSysEntry
    End Function

    ' No dongle is attached here.
    Public Function CmGetBoxes(entry As HCMSysEntry, boxesOption As CmGetBoxesOption) As CmBoxInfo()
        Return New CmBoxInfo() {}
    End Function
End Class
