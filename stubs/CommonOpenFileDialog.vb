' Stand-in for Microsoft.WindowsAPICodePack's folder picker, which NuGet does not serve here.
' Only the members that CommonLib calls; the work is done by .NET Framework's FolderBrowserDialog.

Namespace Microsoft.WindowsAPICodePack.Dialogs

    Public Enum CommonFileDialogResult
        Ok = 1
        Cancel = 2
    End Enum

    Public Class CommonOpenFileDialog
        Public Property IsFolderPicker As Boolean
        Public Property EnsureReadOnly As Boolean
        Public Property AllowNonFileSystemItems As Boolean
        Public Property InitialDirectory As String
        Public Property FileName As String

        ''' <summary>
        ''' Opens at InitialDirectory; Ok with FileName set to the picked folder, else Cancel.
        ''' </summary>
        Public Function ShowDialog() As CommonFileDialogResult
            Using dlg As New FolderBrowserDialog
                dlg.SelectedPath = InitialDirectory
                If dlg.ShowDialog() = DialogResult.OK Then
                    FileName = dlg.SelectedPath
                    Return CommonFileDialogResult.Ok
                End If
            End Using
            Return CommonFileDialogResult.Cancel
        End Function
    End Class

End Namespace
