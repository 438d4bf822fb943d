' Stand-in for the SenseSDK controls (a Windows Mobile UI library no registry serves): the header,
' which draws its Text as a title on a dark bar.
Namespace StedySoft.SenseSDK

    Public Class SenseHeaderControl
        Inherits Control

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.FromArgb(48, 48, 48)
            ForeColor = Color.White
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using bold As New Font(Font, FontStyle.Bold)
                SenseDrawing.DrawLine(e.Graphics, Text, bold, ForeColor, New Rectangle(6, 0, Width - 12, Height), StringAlignment.Near)
            End Using
        End Sub

    End Class

End Namespace
