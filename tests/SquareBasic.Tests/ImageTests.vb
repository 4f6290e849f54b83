Imports System.Drawing

''' <summary>Jobs 8 to 14: the image store, image editing, text on images and fonts.</summary>
Public Class ImageTests
    Private Const UserFontFile As String = "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"
    ''' <summary>
    ''' Each test instance gets its own random temporary folder, so files saved by different tests
    ''' never share a path.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName

    ''' <summary>Saves the named image through ImageList.SaveImage and reads the file's pixels back.</summary>
    Private Function Saved(name As String) As Bitmap
        ' The image goes through a real file. Copying the loaded bitmap and disposing the one
        ' opened from the path lets GDI+ release the file.
        Dim path As String = IO.Path.Combine(Folder, name & ".png")
        Assert.True(CBool(SquareBasic.ImageList.SaveImage(name, path)))
        Using file As New Bitmap(path)
            Return New Bitmap(file)
        End Using
    End Function

    <Fact>
    Public Sub ImageStoreLoadsCreatesDuplicatesSavesAndRemoves()
        ' A 4 by 3 image with one red pixel at 1,1, saved as PNG, JPEG and BMP. Each is loaded
        ' under its extension as the name.
        Using source As New Bitmap(4, 3)
            source.SetPixel(1, 1, Color.Red)
            source.Save(IO.Path.Combine(Folder, "in.png"), Drawing.Imaging.ImageFormat.Png)
            source.Save(IO.Path.Combine(Folder, "in.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
            source.Save(IO.Path.Combine(Folder, "in.bmp"), Drawing.Imaging.ImageFormat.Bmp)
        End Using
        For Each kind As String In {"png", "jpg", "bmp"}
            Assert.True(CBool(SquareBasic.ImageList.LoadFromFile(kind, IO.Path.Combine(Folder, "in." & kind))))
            Assert.Equal(4.0, CDbl(Imaging.GetWidth(kind)))
        Next
        ' A file URI stands in for a web address. The red pixel at 1,1 must survive loading and
        ' saving again.
        Assert.True(CBool(SquareBasic.ImageList.LoadFromUrl("url", New Uri(IO.Path.Combine(Folder, "in.png")).AbsoluteUri)))
        Assert.Equal(Color.Red.ToArgb(), Saved("url").GetPixel(1, 1).ToArgb())

        Assert.True(CBool(SquareBasic.ImageList.CreateNew("new", 6, 5)))
        ' The copy is taken before the original is painted. The copy keeps the red at 1,1 and
        ' stays transparent at 0,0, so it shares no pixels with the original.
        Assert.True(CBool(SquareBasic.ImageList.DuplicateImage("copy", "png")))
        Imaging.SetPixel("png", 0, 0, "Blue", 255)
        Dim copy As Bitmap = Saved("copy")
        Assert.Equal(Color.Red.ToArgb(), copy.GetPixel(1, 1).ToArgb())
        Assert.Equal(0, copy.GetPixel(0, 0).A)
        Assert.Equal(New Size(6, 5), Saved("new").Size)

        ' A reference to the stored image is held so that, after removal, reading Width throws the
        ' ArgumentException GDI+ gives for a disposed image.
        Dim removed As Image = Globals.Images("copy")
        Assert.True(CBool(SquareBasic.ImageList.RemoveImage("copy")))
        Assert.Throws(Of ArgumentException)(Function() removed.Width)
        AssertFails("ImageNotFound", Function() Imaging.GetWidth("copy"))
    End Sub

    <Fact>
    Public Sub ImageGeometryFlipsRotatesAndRescales()
        ' A red pixel at 0,0 on a 20 by 10 image is traced through each step. Flipping
        ' horizontally moves it to 19,0. Flipping vertically moves it to 19,9. Rotating by 180
        ' brings it back to 0,0. A clockwise turn makes the image 10 by 20 and moves it to 9,0. A
        ' counterclockwise turn returns it to 0,0.
        SquareBasic.ImageList.CreateNew("shape", 20, 10)
        Imaging.SetPixel("shape", 0, 0, "Red", 255)
        Imaging.FlipHorizontally("shape")
        Assert.Equal(255, Saved("shape").GetPixel(19, 0).R)
        Imaging.FlipVertically("shape")
        Assert.Equal(255, Saved("shape").GetPixel(19, 9).R)
        Imaging.Rotate180("shape")
        Assert.Equal(255, Saved("shape").GetPixel(0, 0).R)
        Imaging.RotateClockwise("shape")
        Assert.Equal({10.0, 20.0}, {CDbl(Imaging.GetWidth("shape")), CDbl(Imaging.GetHeight("shape"))})
        Assert.Equal(255, Saved("shape").GetPixel(9, 0).R)
        Imaging.RotateCounterclockwise("shape")
        Assert.Equal(255, Saved("shape").GetPixel(0, 0).R)
        Imaging.Rescale("shape", 40, 5)
        Assert.Equal(New Size(40, 5), Saved("shape").Size)
    End Sub

    <Fact>
    Public Sub ImageDrawingShapesPixelsAndTransparency()
        SquareBasic.ImageList.CreateNew("canvas", 60, 60)
        ' The filled rectangle covers x and y from 10 to 29, so 20,20 and 29,29 are lime while
        ' 30,30 stays transparent.
        Imaging.DrawSolidRectangle("canvas", 10, 10, 20, 20, "Lime", 255)
        ' The outline is found at both x 40 and x 50, so it spans 11 pixels. Its inside point at
        ' 45,45 is left untouched.
        Imaging.DrawRectangle("canvas", 40, 40, 10, 10, "Blue", 255)
        Imaging.DrawLine("canvas", 0, 55, 59, 55, "Red", 255)
        ' The filled ellipse fits in x 40 to 60 and y 0 to 20, centred on 50,10. Its corner at
        ' 59,0 stays free for the half-transparent pixel set below.
        Imaging.DrawSolidEllipse("canvas", 40, 0, 20, 20, "Yellow", 255)
        ' The outlined circle fits in x 0 to 20 and y 35 to 55. Its top point at 10,35 is purple,
        ' and its centre at 10,45 is still transparent.
        Imaging.DrawEllipse("canvas", 0, 35, 20, 20, "Purple", 255)
        SquareBasic.ImageList.CreateNew("stamp", 2, 2)
        Imaging.DrawSolidRectangle("stamp", 0, 0, 2, 2, "Orange", 255)
        ' The 2 by 2 orange stamp lands at the top left, so 1,1 is orange.
        Imaging.DrawImage("canvas", "stamp", 0, 0)
        ' An alpha of 128 is kept in the saved PNG, not flattened to opaque.
        Imaging.SetPixel("canvas", 59, 0, "Navy", 128)

        Dim canvas As Bitmap = Saved("canvas")
        Assert.Equal(Color.Lime.ToArgb(), canvas.GetPixel(20, 20).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), canvas.GetPixel(29, 29).ToArgb())
        Assert.Equal(0, canvas.GetPixel(30, 30).A)
        Assert.Equal(Color.Blue.ToArgb(), canvas.GetPixel(40, 45).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), canvas.GetPixel(50, 45).ToArgb())
        Assert.Equal(0, canvas.GetPixel(45, 45).A)
        Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(30, 55).ToArgb())
        Assert.Equal(Color.Yellow.ToArgb(), canvas.GetPixel(50, 10).ToArgb())
        Assert.Equal(Color.Purple.ToArgb(), canvas.GetPixel(10, 35).ToArgb())
        Assert.Equal(0, canvas.GetPixel(10, 45).A)
        Assert.Equal(Color.Orange.ToArgb(), canvas.GetPixel(1, 1).ToArgb())
        Assert.Equal(128, canvas.GetPixel(59, 0).A)

        ' GetPixel gives back a colour name, not a number.
        Assert.Equal("Lime", CStr(Imaging.GetPixel("canvas", 20, 20)))
        Imaging.SetPixel("canvas", 0, 59, "#FF0102", 255)
        Assert.Equal("Black", CStr(Imaging.GetPixel("canvas", 0, 59)))
        ' Every lime pixel becomes fully transparent, including 20,20.
        Imaging.MakeColorTransparent("canvas", "Lime")
        Assert.Equal(0, Saved("canvas").GetPixel(20, 20).A)
    End Sub

    <Fact>
    Public Sub NearestColourNameIsTheClosestKnownColour()
        SquareBasic.ImageList.CreateNew("tones", 2, 1)
        ' Writing straight into the stored bitmap gives colours that no name matches exactly.
        ' 250,2,3 must come back as its nearest known colour, Red. 0,255,255 is the value that
        ' Aqua and Cyan share, and Aqua is expected.
        Dim picture As Bitmap = DirectCast(Globals.Images("tones"), Bitmap)
        picture.SetPixel(0, 0, Color.FromArgb(250, 2, 3))
        picture.SetPixel(1, 0, Color.FromArgb(0, 255, 255))
        Assert.Equal("Red", CStr(Imaging.GetPixel("tones", 0, 0)))
        Assert.Equal("Aqua", CStr(Imaging.GetPixel("tones", 1, 0)))
    End Sub

    <Fact>
    Public Sub TextIsDrawnWithAUserFontAndWithASystemFont()
        Fonts.AddUserFont("Test Sans", UserFontFile)
        SquareBasic.ImageList.CreateNew("user", 120, 40)
        ' Mono's libgdiplus 6.1 draws text from a private font collection as empty boxes, and now and
        ' then not at all, so only the font's way from the name to the drawing is checked here.
        Assert.True(CBool(Imaging.DrawText("user", "Hello", 2, 2, "Test Sans", 16, "Black", 255)))
        SquareBasic.ImageList.CreateNew("system", 120, 40)
        ' Here the family name must be found among the system fonts, not among the user fonts.
        Assert.True(CBool(Imaging.DrawText("system", "Hello", 2, 2, "DejaVu Sans", 16, "Black", 255)))
        Fonts.RemoveUserFont("Test Sans")
    End Sub

    <Fact>
    Public Sub SmallBasicImagesLoadThroughTheRuntimeImageList()
        Using source As New Bitmap(7, 9)
            source.Save(IO.Path.Combine(Folder, "sb.png"), Drawing.Imaging.ImageFormat.Png)
        End Using
        ' LoadImage returns a name, and the sizes of the 7 by 9 image are read back through that
        ' name.
        Dim name As Primitive = GraphicsWindowImages.LoadImage(IO.Path.Combine(Folder, "sb.png"))
        Assert.Equal(7.0, CDbl(GraphicsWindowImages.GetWidthOfImage(name)))
        Assert.Equal(9.0, CDbl(GraphicsWindowImages.GetHeightOfImage(name)))
    End Sub

    <Fact>
    Public Sub UserFontsAreAddedFoundAndRemoved()
        Assert.True(CBool(Fonts.AddUserFont("Mine", UserFontFile)))
        ' Adding the same name twice gives False the second time, and a file that does not exist
        ' is refused.
        Assert.False(CBool(Fonts.AddUserFont("Mine", UserFontFile)))
        Assert.True(CBool(Fonts.UserFontExists("Mine")))
        Assert.Equal(UserFontFile, CStr(Fonts.GetUserFontPath("Mine")))
        Assert.True(CBool(Fonts.RemoveUserFont("Mine")))
        Assert.False(CBool(Fonts.UserFontExists("Mine")))
        Assert.False(CBool(Fonts.AddUserFont("Missing", IO.Path.Combine(Folder, "none.ttf"))))
    End Sub

    <Fact>
    Public Sub SystemFontsComeFromTheFontRegistryAndWindir()
        Assert.True(CBool(Fonts.SystemFontExists("DejaVu Sans")))
        Dim path As String = Fonts.GetSystemFontPath("DejaVu Sans")
        ' The backslashes are kept as written. On Linux they are part of a file name, so the path
        ' is a single file in WINDIR's parent folder, named after WINDIR's last folder followed by
        ' \Fonts\DejaVuSans.ttf.
        Assert.Equal(Environment.GetEnvironmentVariable("WINDIR") & "\Fonts\DejaVuSans.ttf", path)
        Assert.True(IO.File.Exists(path))
        Assert.False(CBool(Fonts.SystemFontExists("No Such Font")))

        ' An entry may hold a full path in place of a file name; the list is read again to take it.
        Dim entries As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts", True)
        entries.SetValue("Full Path Font (TrueType)", UserFontFile)
        Try
            ' Invoking the type initializer again reruns FontResolver's shared setup, so the list
            ' is rebuilt from the registry and picks up the new entry.
            GetType(FontResolver).TypeInitializer.Invoke(Nothing, Nothing)
            Assert.Equal(UserFontFile, CStr(Fonts.GetSystemFontPath("Full Path Font")))
        Finally
            entries.DeleteValue("Full Path Font (TrueType)")
            ' It runs once more after the entry is deleted, so later tests see the list without
            ' it.
            GetType(FontResolver).TypeInitializer.Invoke(Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub BadArgumentsAreReportedThroughErrors()
        SquareBasic.ImageList.CreateNew("small", 10, 10)
        AssertFails("ImageNotFound", Function() Imaging.FlipVertically("nothing"))
        ' The problems, in order, are an alpha of 256, beyond 0 to 255, and a width of 0. Next
        ' comes x 10 on a 10-wide image, whose columns end at 9. The last duplicate uses a name
        ' that is already taken.
        AssertFails("ParameterInvalid", Function() Imaging.DrawLine("small", 0, 0, 5, 5, "Red", 256))
        AssertFails("ParameterInvalid", Function() Imaging.DrawSolidRectangle("small", 0, 0, 0, 5, "Red", 255))
        AssertFails("ParameterInvalid", Function() Imaging.GetPixel("small", 10, 0))
        AssertFails("FontNotFound", Function() Imaging.DrawText("small", "a", 0, 0, "No Such Font", 10, "Red", 255))
        AssertFails("FontNotFound", Function() Fonts.GetSystemFontPath("No Such Font"))
        AssertFails("ResourceNotFound", Function() SquareBasic.ImageList.LoadFromFile("x", IO.Path.Combine(Folder, "none.png")))
        AssertFails("ParameterInvalid", Function() SquareBasic.ImageList.DuplicateImage("small", "small"))
    End Sub
End Class
