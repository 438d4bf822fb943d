' Stand-in for NETCFFolderDialog, the folder picker of the Windows Mobile device. It hands on to the
' Windows Forms FolderBrowserDialog, which starts at DefaultFolder.
Imports System.IO

Namespace NETCFFolderDialog

    Public Class FolderDialog

        Private _folder As String = ""

        Public Property DefaultFolder() As String = ""

        Public ReadOnly Property Folder() As String
            Get
                Return _folder
            End Get
        End Property

        Public Sub OpenDialog()
            Using dlg As New FolderBrowserDialog
                ' The device's folders have no separator at their end.
                Dim start As String = Path.GetFullPath(DefaultFolder.Replace("\"c, Path.DirectorySeparatorChar))
                dlg.SelectedPath = If(start.Length > 1, start.TrimEnd(Path.DirectorySeparatorChar), start)
                _folder = IIf(dlg.ShowDialog() = DialogResult.OK, dlg.SelectedPath, "")
            End Using
        End Sub

    End Class

End Namespace
