' Stand-in for OpenNETCF's notification LED of the Windows Mobile device. This machine has no such
' LED, so a status that is set is only kept.
Namespace OpenNETCF.WindowsCE.Notification

    Public Class Led

        Public Enum LedState
            Off = 0
            [On] = 1
        End Enum

        Private ReadOnly _states As New Dictionary(Of Integer, LedState)

        Public Sub SetLedStatus(ByVal index As Integer, ByVal state As LedState)
            _states(index) = state
        End Sub

    End Class

End Namespace
