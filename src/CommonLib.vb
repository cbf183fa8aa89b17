' Wraps two modal UI helpers the window shares. The folder picker always returns a usable path.
' The error box stays silent for empty text, so a caller can pass a validation result straight in.
Imports Microsoft.WindowsAPICodePack.Dialogs   'コモンダイアログ

Imports System.Windows

Public Class CommonLib

    ''' <summary>
    ''' フォルダー選択ダイアログを開く
    ''' </summary>
    ''' <param name="defaultPath">選択ダイアログが開いたときに初期選択されるパス</param>
    ''' <returns>選択したフォルダーパス(キャンセルのときはdefaultPathが返される)</returns>
    ''' <remarks></remarks>
    Public Shared Function Show_FolderSelectDialog(ByVal defaultPath As String) As String
        'デフォルトの戻り値
        Dim retVal As String = defaultPath

        'フォルダ選択ダイアログの設定
        Dim dlg As New CommonOpenFileDialog
        With dlg
            .IsFolderPicker = True
            .EnsureReadOnly = False
            .AllowNonFileSystemItems = False
            ' Setting InitialDirectory to the current value makes the picker open where the
            ' previous choice was; a cancel then hands that same value back unchanged.
            .InitialDirectory = defaultPath
        End With

        'ダイアログを表示する
        If dlg.ShowDialog() = CommonFileDialogResult.Ok Then
            retVal = dlg.FileName
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' エラーメッセージ表示
    ''' </summary>
    ''' <param name="msg">メッセージ内容</param>
    ''' <remarks></remarks>
    Public Shared Sub Show_ErrorMessage(ByVal msg As String)
        If msg.Length > 0 Then
            MessageBox.Show(msg, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

End Class
