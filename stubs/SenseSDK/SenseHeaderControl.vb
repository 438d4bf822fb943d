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
            Using bold As New Font(Font, FontStyle.Bold), brush As New SolidBrush(ForeColor), format As New StringFormat
                format.LineAlignment = StringAlignment.Center
                format.Trimming = StringTrimming.EllipsisCharacter
                format.FormatFlags = StringFormatFlags.NoWrap
                e.Graphics.DrawString(Text, bold, brush, New RectangleF(6, 0, Width - 12, Height), format)
            End Using
        End Sub

    End Class

End Namespace
