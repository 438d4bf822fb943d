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
                dlg.SelectedPath = Path.GetFullPath(DefaultFolder.Replace("\"c, Path.DirectorySeparatorChar))
                _folder = IIf(dlg.ShowDialog() = DialogResult.OK, dlg.SelectedPath, "")
            End Using
        End Sub

    End Class

End Namespace
