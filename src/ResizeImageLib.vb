' Resizes one image file per ResizeImage call. The new size fits inside param.maxWidth by
' param.maxHeight and keeps the aspect ratio; the image is drawn with the chosen interpolation and
' saved in the chosen format under saveFolderPath. The caller fills param first. The shared list
' functions supply the format and method labels, which the two Convert functions map back to GDI+
' values. The bitmaps, the Graphics object and fileCount persist across calls, so one instance
' should handle one batch.
Imports System.Runtime.CompilerServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class ResizeImageLib
    Implements IDisposable

    ''' <summary>
    ''' Read afresh on every ResizeImage call, so changing it between calls only affects later
    ''' files.
    ''' </summary>
    Public param As New ResizeImageParam

    Private resizeWidth As Integer = 0
    Private resizeHeight As Integer = 0
    ''' <summary>
    ''' Sequence number for prefixed names. It starts at 1 and advances once per ResizeImage call
    ''' that does not throw, whether or not the file was an image.
    ''' </summary>
    Private fileCount As Integer = 1
    Private tmpImage As Image = Nothing
    ''' <summary>
    ''' Kept between calls: each object is disposed when the next image replaces it, and the last
    ''' set is disposed in Dispose.
    ''' </summary>
    Private orgImage As Image = Nothing
    Private newImage As Image = Nothing
    Private graphicsObj As Graphics = Nothing

    Public Const formatPNG As String = "PNG"
    Public Const formatJPG As String = "JPG"
    Public Const formatBMP As String = "BMP"
    Public Const formatGIF As String = "GIF"

    ''' <summary>
    ''' Each label starts with a digit that Convert_resizeMethod matches on; these digits equal the
    ''' InterpolationMode values the labels map to.
    ''' </summary>
    Public Const method3_バイリニア法 As String = "3：バイリニア法"
    Public Const method4_バイキュービック法 As String = "4：バイキュービック法法"
    Public Const method5_最近傍法 As String = "5：最近傍法法"
    Public Const method6_高品質バイリニア法 As String = "6：高品質バイリニア法"
    Public Const method7_高品質バイキュービック法 As String = "7：高品質バイキュービック法"

    ''' <summary>
    ''' リサイズ対象のイメージファイルから、リサイズイメージを生成
    ''' </summary>
    ''' <param name="targetFilePath"></param>
    ''' <remarks></remarks>
    Public Sub ResizeImage(ByVal targetFilePath As String)
        Try
            ' Extensions are compared in upper case, so matching ignores case. Files with any
            ' other extension, or none, produce no output.
            Dim ext As String = Path.GetExtension(targetFilePath).ToUpper
            If ext = ".JPG" OrElse ext = ".JPEG" OrElse ext = ".PNG" OrElse ext = ".BMP" OrElse ext = ".GIF" Then

                '元ファイルをイメージとして取り込む
                If Not orgImage Is Nothing Then orgImage.Dispose()
                ' Copying into a new Bitmap and disposing the loaded image frees the source file,
                ' which Image.FromFile keeps locked while that image exists.
                Using tmp As Image = Image.FromFile(targetFilePath)
                    orgImage = New Bitmap(tmp)
                End Using

                'リサイズの幅、高さを計算する　帰り値:resizeWidth  resizeHeight
                CulculateSize(orgImage.Width, orgImage.Height)

                '新しいイメージを作成する
                If Not graphicsObj Is Nothing Then graphicsObj.Dispose()
                If Not newImage Is Nothing Then newImage.Dispose()
                newImage = New Bitmap(resizeWidth, resizeHeight)

                '新しいイメージの描画オブジェクトを取得する
                graphicsObj = Graphics.FromImage(newImage)

                'リサイズの方法を設定する　パラメータ
                With graphicsObj
                    .InterpolationMode = Convert_resizeMethod(param.resizeMethod)

                    '元イメージを描画する
                    .DrawImage(orgImage, 0, 0, resizeWidth, resizeHeight)
                End With

                'リサイズしたイメージのファイル名を決める
                Dim saveName As String
                ' A blank or space-only prefix keeps the source base name, e.g. photo.JPEG saved
                ' as PNG becomes photo.png. Otherwise prefix tmp with fileCount 7 gives
                ' tmp_007.png, and counts past 999 simply grow to four digits.
                If param.fileNamePrefix.Trim = String.Empty Then
                    saveName = Path.GetFileNameWithoutExtension(targetFilePath) & "." & param.saveFormat.ToLower
                Else
                    saveName = (param.fileNamePrefix & "_" & Format(fileCount, "000") & "." & param.saveFormat.ToLower)
                End If

                'リサイズしたイメージを保存する
                newImage.Save(param.saveFolderPath & "\" & saveName, Convert_saveFormat(param.saveFormat))

            End If

            ' The count moves even for skipped extensions. With a prefix, a.jpg, notes.txt and
            ' b.png are saved as _001 and _003.
            fileCount += 1

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' 幅、高さから、縮小後の幅、高さを計算する
    ''' </summary>
    ''' <param name="orgWidth">元の幅</param>
    ''' <param name="orgHeight">元の高さ</param>
    ''' <remarks>縮小後の幅、高さは、内部変数:resizeWidth,resizeHeight に格納</remarks>
    Private Sub CulculateSize(ByVal orgWidth As Integer, ByVal orgHeight As Integer)
        ' The smaller ratio wins so both sides fit. For example, 4000x3000 with a max of 1500x900
        ' gives 0.375 and 0.3, so the result is 1200x900. Smaller images are enlarged: 800x600
        ' gives 1.875 and 1.5, also 1200x900. Convert.ToInt32 rounds halves to even.
        Try
            '幅と高さのそれぞれで縮小率を計算する
            Dim resizeParcentWidth As Decimal = CDec(param.maxWidth / orgWidth)
            Dim resizeParcentHeight As Decimal = CDec(param.maxHeight / orgHeight)

            '縮小率の小さいほうを採用する
            Dim resizeParcent As Decimal
            If resizeParcentWidth < resizeParcentHeight Then
                resizeParcent = resizeParcentWidth
            Else
                resizeParcent = resizeParcentHeight
            End If

            '幅と高さをアップデートする
            resizeWidth = Convert.ToInt32(orgWidth * resizeParcent)
            resizeHeight = Convert.ToInt32(orgHeight * resizeParcent)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The same strings must reach Convert_saveFormat unchanged, because it matches them exactly
    ''' and in upper case; any other string maps to Nothing.
    ''' </summary>
    Public Shared Function GetList_saveFormat() As List(Of String)
        Dim retList As New List(Of String)
        Try
            With retList
                .Add(formatPNG)
                .Add(formatJPG)
                .Add(formatBMP)
                .Add(formatGIF)
            End With
            Return retList

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function Convert_saveFormat(ByVal saveFormat As String) As ImageFormat
        Dim retFormat As ImageFormat = Nothing
        Select Case saveFormat
            Case formatJPG
                retFormat = ImageFormat.Jpeg
            Case formatPNG
                retFormat = ImageFormat.Png
            Case formatBMP
                retFormat = ImageFormat.Bmp
            Case formatGIF
                retFormat = ImageFormat.Gif
        End Select
        Return retFormat
    End Function

    Public Shared Function GetList_resizeMethod() As List(Of String)
        Dim retList As New List(Of String)
        Try
            With retList
                .Add(method3_バイリニア法)
                .Add(method4_バイキュービック法)
                .Add(method5_最近傍法)
                .Add(method6_高品質バイリニア法)
                .Add(method7_高品質バイキュービック法)
            End With
            Return retList

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function Convert_resizeMethod(ByVal resizeMethod As String) As Drawing2D.InterpolationMode
        Dim retMethod As Drawing2D.InterpolationMode = Nothing
        ' Only the first character is compared, so the rest of the label does not matter. An
        ' unmatched digit leaves 0, which is InterpolationMode.Default, and an empty string throws
        ' in Substring.
        Select Case resizeMethod.Substring(0, 1)
            Case method3_バイリニア法.Substring(0, 1)
                retMethod = Drawing2D.InterpolationMode.Bilinear
            Case method4_バイキュービック法.Substring(0, 1)
                retMethod = Drawing2D.InterpolationMode.Bicubic
            Case method5_最近傍法.Substring(0, 1)
                retMethod = Drawing2D.InterpolationMode.NearestNeighbor
            Case method6_高品質バイリニア法.Substring(0, 1)
                retMethod = Drawing2D.InterpolationMode.HighQualityBilinear
            Case method7_高品質バイキュービック法.Substring(0, 1)
                retMethod = Drawing2D.InterpolationMode.HighQualityBicubic
        End Select
        Return retMethod
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard keeps a second Dispose call from releasing the cached bitmaps and Graphics
        ' again.
        If Not Me.disposedValue Then
            'アンマネージオブジェクトを解放

            If Not newImage Is Nothing Then
                newImage.Dispose()
            End If
            If Not graphicsObj Is Nothing Then
                graphicsObj.Dispose()
            End If
            If Not orgImage Is Nothing Then
                orgImage.Dispose()
            End If
            If Not tmpImage Is Nothing Then
                orgImage.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
