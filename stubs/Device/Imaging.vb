' Stand-in for Microsoft.Drawing, the imaging API of the Windows Mobile device: it decodes an image
' held in a buffer (PNG here) with System.Drawing, and the image draws itself onto a Graphics.
Imports System.IO

Namespace Microsoft.Drawing

    Public Enum BufferDisposalFlag
        None = 0
    End Enum

    Public Interface IImage
        Sub Draw(ByVal g As Graphics, ByVal bounds As Rectangle)
    End Interface

    Public Class ImagingFactory

        Public Shared Function GetImaging() As ImagingFactory
            Return New ImagingFactory
        End Function

        Public Sub CreateImageFromBuffer(ByVal buffer As Byte(), ByVal size As UInteger, ByVal disposalFlag As BufferDisposalFlag, ByRef image As IImage)
            Using ms As New MemoryStream(buffer, 0, CInt(size))
                Using decoded As Image = System.Drawing.Image.FromStream(ms)
                    image = New BitmapImage(New Bitmap(decoded))
                End Using
            End Using
        End Sub

        Private Class BitmapImage
            Implements IImage

            Private ReadOnly _bitmap As Bitmap

            Public Sub New(ByVal bitmap As Bitmap)
                _bitmap = bitmap
            End Sub

            Public Sub Draw(ByVal g As Graphics, ByVal bounds As Rectangle) Implements IImage.Draw
                g.DrawImage(_bitmap, bounds)
            End Sub
        End Class

    End Class

End Namespace
