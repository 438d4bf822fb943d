' Stand-in for OpenNETCF's notification LED of the Windows Mobile device. This machine has no such
' LED, so setting its status lights nothing.
Namespace OpenNETCF.WindowsCE.Notification

    Public Class Led

        Public Enum LedState
            Off = 0
            [On] = 1
        End Enum

        Public Sub SetLedStatus(ByVal index As Integer, ByVal state As LedState)
        End Sub

    End Class

End Namespace
