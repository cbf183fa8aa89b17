''' <summary>
''' MainWindowのViewModel。フォルダー、画像一覧、リサイズの設定を保持し、リサイズを実行する
''' </summary>
Public Class vmMainWindow
    Implements INotifyPropertyChanged
    Implements IDisposable

    Public Event PropertyChanged(ByVal sender As Object, _
                          ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Viewに、PropertyChangedを通知する
    ''' </summary>
    ''' <param name="senderName">通知を発したプロパティ名</param>
    ''' <remarks></remarks>
    Private Sub RaiseEvent_PropertyChanged(ByVal senderName As String)
        ' The name passed must match the property name exactly, or bound controls will not
        ' refresh.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(senderName))
    End Sub

#Region "Constructor"
    ''' <summary>
    ''' The window is taken as Object so that this class names no WPF type.
    ''' </summary>
    Public Sub New(ByVal window As Object)
    End Sub
#End Region

#Region "プロパティ"

    Private xReadFrom As String = ""
    ''' <summary>
    ''' Setting the folder lists its image files again.
    ''' </summary>
    Public Property ReadFrom() As String
        Get
            Return xReadFrom
        End Get
        Set(ByVal value As String)
            ' The setter always stores the value, notifies and reloads, even when the value is
            ' unchanged, so each assignment rebuilds the list and resets every IsTarget choice.
            xReadFrom = value
            RaiseEvent_PropertyChanged("ReadFrom")
            LoadImageFiles()
        End Set
    End Property

    ''' <summary>
    ''' The same collection instance is kept for the object's life and is only cleared and refilled,
    ''' so no PropertyChanged is raised for ImageFiles and views follow its collection-change
    ''' events.
    ''' </summary>
    Private xImageFiles As New ObservableCollection(Of mImageFileInfo)
    Public ReadOnly Property ImageFiles() As ObservableCollection(Of mImageFileInfo)
        Get
            Return xImageFiles
        End Get
    End Property

    Private xSelectedImage As mImageFileInfo = Nothing
    Public Property SelectedImage() As mImageFileInfo
        Get
            Return xSelectedImage
        End Get
        Set(ByVal value As mImageFileInfo)
            xSelectedImage = value
            RaiseEvent_PropertyChanged("SelectedImage")
        End Set
    End Property

    Private xSaveTo As String = ""
    Public Property SaveTo() As String
        Get
            Return xSaveTo
        End Get
        Set(ByVal value As String)
            xSaveTo = value
            RaiseEvent_PropertyChanged("SaveTo")
        End Set
    End Property

    Private xParamMaxWidth As String = "1500"
    Public Property ParamMaxWidth() As String
        Get
            Return xParamMaxWidth
        End Get
        Set(ByVal value As String)
            ' Only the converted integer's text is stored, so ValidateAll and ResizeImages can
            ' apply CInt to it; the tests show "12a3" stored as "123".
            xParamMaxWidth = ValueConvert.Remove.forInteger(value).ToString
            RaiseEvent_PropertyChanged("ParamMaxWidth")
        End Set
    End Property

    Private xParamMaxHeight As String = "900"
    Public Property ParamMaxHeight() As String
        Get
            Return xParamMaxHeight
        End Get
        Set(ByVal value As String)
            xParamMaxHeight = ValueConvert.Remove.forInteger(value).ToString
            RaiseEvent_PropertyChanged("ParamMaxHeight")
        End Set
    End Property

    ''' <summary>
    ''' An empty prefix keeps the original file names.
    ''' </summary>
    Private xParamFileNamePrefix As String = ""
    Public Property ParamFileNamePrefix() As String
        Get
            Return xParamFileNamePrefix
        End Get
        Set(ByVal value As String)
            ' The tests show "写真 A-1" stored as "A-1".
            xParamFileNamePrefix = ValueConvert.Remove.forAlphaFileName(value)
            RaiseEvent_PropertyChanged("ParamFileNamePrefix")
        End Set
    End Property

    Private xSaveFormatList As List(Of String) = ResizeImageLib.GetList_saveFormat
    Public ReadOnly Property SaveFormatList() As List(Of String)
        Get
            Return xSaveFormatList
        End Get
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so xSaveFormatList must be declared above this
    ''' line; an empty list would make construction fail here.
    ''' </summary>
    Private xSaveFormat As String = xSaveFormatList(0)
    Public Property SaveFormat() As String
        Get
            Return xSaveFormat
        End Get
        Set(ByVal value As String)
            xSaveFormat = value
            RaiseEvent_PropertyChanged("SaveFormat")
        End Set
    End Property

    Private xResizeMethodList As List(Of String) = ResizeImageLib.GetList_resizeMethod
    Public ReadOnly Property ResizeMethodList() As List(Of String)
        Get
            Return xResizeMethodList
        End Get
    End Property

    ''' <summary>
    ''' Depends on xResizeMethodList being initialized first, in the same way as xSaveFormat.
    ''' </summary>
    Private xResizeMethod As String = xResizeMethodList(0)
    Public Property ResizeMethod() As String
        Get
            Return xResizeMethod
        End Get
        Set(ByVal value As String)
            xResizeMethod = value
            RaiseEvent_PropertyChanged("ResizeMethod")
        End Set
    End Property

#End Region

#Region "画像一覧"

    ''' <summary>
    ''' READ FROM フォルダの画像ファイルを、ファイル名順に一覧にする
    ''' </summary>
    ''' <remarks>ResizeImageLib.ResizeImage が扱う拡張子のみ。フォルダが無いときは空</remarks>
    Private Sub LoadImageFiles()
        ' Clearing comes before the existence check, so a missing or empty folder leaves an empty
        ' list rather than the previous folder's files.
        xImageFiles.Clear()
        If Not Directory.Exists(xReadFrom) Then Return

        Dim filePaths As String() = Directory.GetFiles(xReadFrom)
        ' All paths share one folder, so sorting full paths orders the list by file name;
        ' ResizeImages processes files in this order.
        Array.Sort(filePaths)
        For Each filePath As String In filePaths
            ' Upper-casing makes the extension match ignore case, so "a.JPG" and "b.jpg" are both
            ' listed, while "notes.txt" is not.
            Select Case Path.GetExtension(filePath).ToUpper
                Case ".JPG", ".JPEG", ".PNG", ".BMP", ".GIF"
                    ' The full image file itself serves as the thumbnail source.
                    xImageFiles.Add(New mImageFileInfo With {.FilePath = filePath,
                                                             .FileName = Path.GetFileName(filePath),
                                                             .ThumbnailPath = filePath})
            End Select
        Next
    End Sub

#End Region

#Region "変換の実行"

    ''' <summary>
    ''' 入力内容のチェック
    ''' </summary>
    ''' <returns>エラーが無いときは空文字、あるときは1行に1つのエラーメッセージ</returns>
    Public Function ValidateAll() As String
        Dim errors As New List(Of String)
        ' Every check runs instead of stopping at the first failure, and messages keep this fixed
        ' order: folders, then width, then height.
        If Not Directory.Exists(xReadFrom) Then errors.Add("READ FROM のフォルダがありません。")
        If Not Directory.Exists(xSaveTo) Then errors.Add("SAVE TO のフォルダがありません。")
        ' CInt relies on the setters having stored integer text; the defaults "1500" and "900"
        ' also convert.
        If CInt(xParamMaxWidth) <= 0 Then errors.Add("最大幅 は1以上にしてください。")
        If CInt(xParamMaxHeight) <= 0 Then errors.Add("最大高さ は1以上にしてください。")
        Return String.Join(vbCrLf, errors)
    End Function

    ''' <summary>
    ''' チェックされた画像を、一覧の順にリサイズして SAVE TO に保存する
    ''' </summary>
    Public Sub ResizeImages()
        ' Using disposes the library after the loop, even when ResizeImage throws partway through
        ' the list.
        Using resizeLib As New ResizeImageLib
            'paramは構造体なので、フィールドに直接セットする
            resizeLib.param.saveFolderPath = xSaveTo
            resizeLib.param.maxWidth = CInt(xParamMaxWidth)
            resizeLib.param.maxHeight = CInt(xParamMaxHeight)
            resizeLib.param.fileNamePrefix = xParamFileNamePrefix
            resizeLib.param.saveFormat = xSaveFormat
            resizeLib.param.resizeMethod = xResizeMethod

            ' In the tests, output numbers count only processed files: with the second of three
            ' images unchecked, the first and third become _001 and _002.
            For Each imageFile As mImageFileInfo In xImageFiles
                If imageFile.IsTarget Then resizeLib.ResizeImage(imageFile.FilePath)
            Next
        End Using
    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' 一覧を解放する
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the list is emptied; no other resource is released here.
        xImageFiles.Clear()
    End Sub
#End Region

End Class
