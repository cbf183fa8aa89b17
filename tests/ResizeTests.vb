''' <summary>
''' The jobs of the window, run through vmMainWindow and ResizeImageLib as MainWindow drives them.
''' ResizeImageLib joins folder and name with "\", so under Linux a saved file stands beside SaveTo
''' as "&lt;SaveTo&gt;\&lt;name&gt;"; Saved reads it there.
''' </summary>
Public Class ResizeTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each Fact gets its own temp root, and Dispose
    ''' deletes that root.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly readFrom As String = Path.Combine(root, "in")
    Private ReadOnly saveTo As String = Path.Combine(root, "out")

    Public Sub New()
        Directory.CreateDirectory(readFrom)
        Directory.CreateDirectory(saveTo)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting recursively also removes the saved files that sit directly under root.
        Directory.Delete(root, True)
    End Sub

    Private Sub MakeImage(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal format As ImageFormat)
        Using bmp As New Bitmap(width, height)
            bmp.Save(Path.Combine(readFrom, name), format)
        End Using
    End Sub

    Private Function Saved(ByVal name As String) As String
        ' The name is joined with "\" rather than Path.Combine, so the path matches the one
        ' ResizeImageLib writes to.
        Return saveTo & "\" & name
    End Function

    Private Sub AssertImage(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal format As ImageFormat)
        Using img As Image = Image.FromFile(Saved(name))
            Assert.Equal(New Size(width, height), img.Size)
            ' ImageFormat equality compares format GUIDs, so this checks the encoding actually
            ' written, not the file extension.
            Assert.Equal(format, img.RawFormat)
        End Using
    End Sub

    <Fact>
    Public Sub Go_ResizesCheckedImagesIntoSaveToWithPrefix()
        MakeImage("c.bmp", 100, 300, ImageFormat.Bmp)
        MakeImage("a.JPG", 400, 100, ImageFormat.Jpeg)
        MakeImage("b.png", 40, 40, ImageFormat.Png)
        File.WriteAllText(Path.Combine(readFrom, "notes.txt"), "not an image")

        Dim vm As New vmMainWindow(Nothing)
        vm.ReadFrom = readFrom
        ' Sorted by name, with the text file left out.
        Assert.Equal({"a.JPG", "b.png", "c.bmp"}, vm.ImageFiles.Select(Function(f) f.FileName))
        Assert.Equal(Path.Combine(readFrom, "a.JPG"), vm.ImageFiles(0).FilePath)
        vm.ImageFiles(1).IsTarget = False
        vm.SaveTo = saveTo
        vm.ParamMaxWidth = "200"
        vm.ParamMaxHeight = "100"
        vm.ParamFileNamePrefix = "img"
        vm.SaveFormat = ResizeImageLib.formatJPG
        Assert.Equal("", vm.ValidateAll())

        vm.ResizeImages()

        ' a.JPG at 400x100 into 200x100 scales by min(0.5, 1) = 0.5, giving 200x50; c.bmp at
        ' 100x300 scales by min(2, 1/3), giving 33x100; the unchecked b.png takes no number.
        AssertImage("img_001.jpg", 200, 50, ImageFormat.Jpeg)
        AssertImage("img_002.jpg", 33, 100, ImageFormat.Jpeg)
        Assert.False(File.Exists(Saved("img_003.jpg")))
        ' Only the two processed images appear among the files directly under root.
        Assert.Equal(2, Directory.GetFiles(root).Length)
    End Sub

    <Fact>
    Public Sub ValidateAll_NamesEachFault_AndSettersCleanTheirInput()
        MakeImage("a.png", 10, 10, ImageFormat.Png)
        Dim vm As New vmMainWindow(Nothing)
        vm.ReadFrom = readFrom
        Assert.Single(vm.ImageFiles)
        ' Pointing at a missing folder empties the list.
        vm.ReadFrom = Path.Combine(root, "missing")
        Assert.Empty(vm.ImageFiles)

        vm.SaveTo = saveTo
        vm.ParamMaxWidth = "0"
        vm.ParamMaxHeight = "12a3"
        vm.ParamFileNamePrefix = "写真 A-1"
        Assert.Equal("123", vm.ParamMaxHeight)
        Assert.Equal("A-1", vm.ParamFileNamePrefix)

        ' Width "0" fails, while height 123 and both existing folders pass, so exactly two
        ' messages come back, in check order.
        Dim lines As String() = vm.ValidateAll().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(2, lines.Length)
        Assert.Contains("READ FROM", lines(0))
        Assert.Contains("最大幅", lines(1))
    End Sub

    <Fact>
    Public Sub ResizeImage_WithoutPrefixKeepsTheName_AndEnlargesSmallImages()
        MakeImage("small.gif", 50, 40, ImageFormat.Gif)
        Using resizeLib As New ResizeImageLib
            resizeLib.param.saveFolderPath = saveTo
            resizeLib.param.maxWidth = 200
            resizeLib.param.maxHeight = 100
            ' A prefix of spaces still keeps the original name, as the assertion on "small.png"
            ' shows.
            resizeLib.param.fileNamePrefix = "  "
            resizeLib.param.saveFormat = ResizeImageLib.formatPNG
            resizeLib.param.resizeMethod = ResizeImageLib.method7_高品質バイキュービック法
            resizeLib.ResizeImage(Path.Combine(readFrom, "small.gif"))

            ' A second call on the same instance releases the images of the first one.
            Dim field = GetType(ResizeImageLib).GetField("newImage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim firstImage As Image = CType(field.GetValue(resizeLib), Image)
            resizeLib.ResizeImage(Path.Combine(readFrom, "small.gif"))
            ' A disposed GDI+ Image throws ArgumentException when its size is read.
            Assert.Throws(Of ArgumentException)(Function() firstImage.Width)
        End Using

        ' 50x40 into 200x100 scales by min(4, 2.5) = 2.5, giving 125x100, so small images are
        ' enlarged.
        AssertImage("small.png", 125, 100, ImageFormat.Png)
    End Sub

    <Fact>
    Public Sub ResizeMethod_ChosenInTheViewModelIsUsed()
        Using bmp As New Bitmap(2, 1)
            bmp.SetPixel(0, 0, Color.Black)
            bmp.SetPixel(1, 0, Color.White)
            ' A 2x1 black-and-white image scales by min(100, 100) = 100, giving 200x100.
            bmp.Save(Path.Combine(readFrom, "bw.png"), ImageFormat.Png)
        End Using
        Dim vm As New vmMainWindow(Nothing)
        vm.ReadFrom = readFrom
        vm.SaveTo = saveTo
        vm.ParamMaxWidth = "200"
        vm.ParamMaxHeight = "100"
        vm.ResizeMethod = ResizeImageLib.method5_最近傍法
        vm.ResizeImages()

        Using img As New Bitmap(Saved("bw.png"))
            ' Nearest neighbour maps x = 90 back to source pixel 0 with no blending, so the pixel
            ' stays pure black; a smoothing method could mix in white near the midpoint.
            Assert.Equal(Color.Black.ToArgb(), img.GetPixel(90, 50).ToArgb())
        End Using
    End Sub

End Class
