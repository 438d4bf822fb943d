' Stand-in for the SenseSDK controls (a Windows Mobile UI library no registry serves): the enums the
' items and message boxes take, and SIP, which asked the device for its input panel.
Namespace StedySoft.SenseSDK

    ''' <summary>
    ''' State of a checkbox item. Checked is the same state as Active, Unchecked the same as Inactive.
    ''' </summary>
    Public Enum ItemStatus
        Inactive = 0
        Active = 1
        Unchecked = Inactive
        Checked = Active
    End Enum

    ''' <summary>
    ''' Over and Vertical put the label above the box, OneLine and Horizontal beside it.
    ''' </summary>
    Public Enum SenseTexboxLayoutStyle
        Over = 0
        OneLine = 1
        Horizontal = 2
        Vertical = 3
    End Enum

    Public Enum SenseMessageBoxButtons
        OK = 0
        YesNo = 1
    End Enum

    Public Class SIP

        ''' <summary>
        ''' On the device this shows the input panel for the window. Here there is none to show.
        ''' </summary>
        Public Shared Sub Enable(ByVal handle As IntPtr)
        End Sub

    End Class

End Namespace
