' Stand-in for the SenseSDK controls (a Windows Mobile UI library no registry serves): the screen
' resolution check, the message box (handed on to the Windows Forms one) and the text alignment.
Namespace StedySoft.SenseSDK.DrawingCE

    Public Class Resolution

        Private Shared ReadOnly _isVGA As Boolean = ReadIsVGA()

        ''' <summary>
        ''' True on a 192 dpi (VGA) screen, False at 96 dpi, the QVGA screen the forms are laid out for.
        ''' </summary>
        Public Shared ReadOnly Property ScreenIsVGA() As Boolean
            Get
                Return _isVGA
            End Get
        End Property

        Private Shared Function ReadIsVGA() As Boolean
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return g.DpiX >= 192
                End Using
            Catch ex As Exception
                ' No screen to ask: take the QVGA one.
                Return False
            End Try
        End Function

    End Class

End Namespace

Namespace StedySoft.SenseSDK.DrawingCE.SenseAPIs

    Public Class SenseMessageBox

        Public Shared Function Show(ByVal text As String, ByVal caption As String, Optional ByVal buttons As SenseMessageBoxButtons = SenseMessageBoxButtons.OK) As DialogResult
            If buttons = SenseMessageBoxButtons.YesNo Then
                Return MessageBox.Show(text, caption, MessageBoxButtons.YesNo)
            End If
            Return MessageBox.Show(text, caption, MessageBoxButtons.OK)
        End Function

    End Class

    Public Class SenseFont

        Public Enum PanelTextAlignment
            TopLeft = 0
            TopCenter = 1
        End Enum

    End Class

End Namespace
