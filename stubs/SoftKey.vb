' Stand-in for SoftKey, the USB dongle's library: no dongle is ever plugged in on this machine.
Public Class SoftKey
    ' Looks for the dongle on the port; returns 0 and its path when found, otherwise a non-zero code.
    Public Shared Function FindPort(ByVal start As Integer, ByRef keyPath As String) As Integer
        keyPath = ""
        Return -1
    End Function
End Class
