' Code-behind for the batch resize window. It creates a vmMainWindow, seeds it from startup
' parameters and sets it as the DataContext, then forwards UI events to it. The folder buttons
' write picker results straight into the view model. The Go button validates before resizing. The
' key handlers close the window or flip the selected image's IsTarget flag. The window owns the
' view model and disposes it in its own Dispose.
Imports Microsoft.WindowsAPICodePack.Dialogs   'コモンダイアログ

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class MainWindow
    Implements IDisposable

    Private msg As String = String.Empty
    Private vm As vmMainWindow

#Region "Constructor"
    ''' <summary>
    ''' Fields from MainWindowParam are copied only when non-empty, so an omitted switch keeps
    ''' whatever value vmMainWindow already holds. DataContext is assigned after the copy, so
    ''' bindings first read the seeded values.
    ''' </summary>
    Public Sub New(ByVal param As MainWindowParam)

        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.Title = "画像リサイズ★一括★"

        '親ViewModel(vmMainWindow)のインスタンス化
        vm = New vmMainWindow(Me)

        '受け取ったパラメーターをプロパティにセット
        If param.ParamMaxWidth.Length > 0 Then vm.ParamMaxWidth = param.ParamMaxWidth
        If param.ParamMaxHeight.Length > 0 Then vm.ParamMaxHeight = param.ParamMaxHeight
        If param.ParamFileNamePrefix.Length > 0 Then vm.ParamFileNamePrefix = param.ParamFileNamePrefix
        If param.SaveTo.Length > 0 Then vm.SaveTo = param.SaveTo
        If param.ReadFrom.Length > 0 Then vm.ReadFrom = param.ReadFrom

        'バインディングソースをセット
        Me.DataContext = vm

    End Sub
#End Region

#Region "共通処理"

    ''' <summary>
    ''' マウスドラッグでウィンドウ移動
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The base call keeps normal left-button handling. DragMove throws when the left button is
        ' no longer down by the time it runs, which is why it is wrapped.
        MyBase.OnMouseLeftButtonDown(e)
        Try
            Me.DragMove()
        Catch ex As Exception
            'マウスのドラッグとクリックとを判別できないために発生するエラーを無視
        End Try
    End Sub

    ''' <summary>
    ''' Exitボタン:クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' KeyDown
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainWindow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                '「ESC」キーで閉じる
                Me.Close()
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Space, Enter and X flip IsTarget on vm.SelectedImage; with nothing selected the key does
    ''' nothing, and other keys are left alone.
    ''' </summary>
    Private Sub ImageList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Select Case e.Key
            Case Key.Space, Key.Enter, Key.X
                '選択されているアイテムの、ターゲット状態を切り換える
                If vm.SelectedImage IsNot Nothing Then
                    vm.SelectedImage.IsTarget = Not vm.SelectedImage.IsTarget
                End If
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' TextBoxが、フォーカスを取得した場合に、内容を選択する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' SelectAll is queued through the Dispatcher rather than called here. It then runs after
        ' the focus and mouse processing that raised GotFocus has finished, so a click placing the
        ' caret does not undo the selection.
        Dim tyuudannyouDelegate As New Action(Sub()
                                                  CType(sender, TextBox).SelectAll()
                                              End Sub)
        ' Sleep blocks the UI thread for 100 ms before the call is queued; no input is processed
        ' during that time.
        System.Threading.Thread.Sleep(100)
        Me.Dispatcher.BeginInvoke(tyuudannyouDelegate)
    End Sub

#End Region

#Region "READ FROM"

    ''' <summary>
    ''' READ FROM フォルダ選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ReadFrom_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'フォルダー指定ダイアログを表示
        vm.ReadFrom = CommonLib.Show_FolderSelectDialog(vm.ReadFrom)
    End Sub
#End Region

#Region "SAVE TO"

    ''' <summary>
    ''' SAVE TO フォルダ選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SaveTo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'フォルダー指定ダイアログを表示
        vm.SaveTo = CommonLib.Show_FolderSelectDialog(vm.SaveTo)
    End Sub
#End Region

#Region "変換の実行"

    ''' <summary>
    ''' GO!
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Go_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' An empty string from ValidateAll counts as success. Show_ErrorMessage stays silent for
        ' it, and only then does ResizeImages run; any other text is shown and the run is skipped.
        msg = vm.ValidateAll
        CommonLib.Show_ErrorMessage(msg)

        If msg.Length = 0 Then
            vm.ResizeImages()
        End If
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue turns repeated Dispose calls into no-ops, so vm is disposed at most once.
        If Not Me.disposedValue Then
            If Not vm Is Nothing Then vm.Dispose()

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
