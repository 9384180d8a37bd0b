Imports System.IO

Public Class JobTests
    ''' <summary>
    ''' Every channel of these three colours is at most 120, well under the 200 threshold Job11 uses
    ''' to count bright name pixels, so photo colours never count as name text.
    ''' </summary>
    Private Shared ReadOnly DarkRed As Color = Color.FromArgb(120, 0, 0)
    Private Shared ReadOnly DarkGreen As Color = Color.FromArgb(0, 100, 0)
    Private Shared ReadOnly DarkBlue As Color = Color.FromArgb(0, 0, 120)

    ''' <summary>Writes three dark photos into dir/photos and returns that folder.</summary>
    Private Shared Function WritePhotos(dir As String) As String
        ' FormHost.WritePhotos names files by position, so a.jpg is DarkRed, b.jpg DarkGreen and
        ' c.jpg DarkBlue; the tests rely on that order for palette cells and photo indexes.
        Return FormHost.WritePhotos(dir, DarkRed, DarkGreen, DarkBlue)
    End Function

    ''' <summary>Builds the palette of WritePhotos, then the mosaic of a striped w x hh source picture.</summary>
    Private Shared Sub BuildMosaicOfPhotos(h As FormHost, w As Integer, hh As Integer, thumbnails As Boolean, ParamArray stripes() As Color)
        ' The palette is built first because the mosaic is assembled from the palette's photos;
        ' BuildPalette returns only once CheckBox11 has been cleared.
        h.BuildPalette(WritePhotos(h.Dir))
        Dim source As String = Path.Combine(h.Dir, "source.png")
        ' The source is written as PNG rather than JPEG so its stripe colours stay exact, which
        ' Job11 needs when it compares a pixel with Color.Red by ARGB value.
        FormHost.WritePicture(source, Imaging.ImageFormat.Png, w, hh, stripes)
        ' CheckBox1 is set before BuildMosaic clicks Button15; tests pass True when they later
        ' need the 256 x 192 thumbnail mosaic or an unsaved thumbnail result.
        h.Ctl(Of CheckBox)("CheckBox1").Checked = thumbnails
        h.BuildMosaic(source)
    End Sub

    ''' <summary>True when c is within JPEG's error of want.</summary>
    Friend Shared Function Near(c As Color, want As Color) As Boolean
        ' Each channel must differ by less than 12, so a decoded 109 against a wanted 120 passes
        ' (difference 11) but 108 fails; CInt makes the subtraction Integer, so a negative
        ' difference is allowed before Math.Abs.
        Return Math.Abs(CInt(c.R) - want.R) < 12 AndAlso Math.Abs(CInt(c.G) - want.G) < 12 AndAlso Math.Abs(CInt(c.B) - want.B) < 12
    End Function

    ''' <summary>A pixel inside palette cell n (10 x 10 cells, 40 a row).</summary>
    Friend Shared Function Cell(h As FormHost, n As Integer) As Color
        ' Cells are 10 pixels square, 40 to a row, and the sample is a cell's centre: n = 2 gives
        ' x = 2 × 10 + 5 = 25 and y = 0 × 10 + 5 = 5, and n = 41 gives (15, 15); Job06 clicks
        ' exactly (25, 5) and expects index 2.
        Return CType(h.Ctl(Of PictureBox)("PictureBox2").Image, Bitmap).GetPixel((n Mod 40) * 10 + 5, (n \ 40) * 10 + 5)
    End Function

    <Fact>
    Public Sub Job01_StartShowsTheFormAfterItsLoad()
        FormHost.Run(Sub(h)
                         Assert.True(h.Form.Visible)
                         ' Label41 carries NumericUpDown7's value, so both are checked at their
                         ' default of 2000; Job02 and Job12 check that the label follows later
                         ' changes.
                         Assert.Contains("最大2000ピクセル", h.Ctl(Of Label)("Label41").Text)
                         Assert.Equal(CDec(2000), h.Ctl(Of NumericUpDown)("NumericUpDown7").Value)
                         Assert.Equal("thumb_cache", h.Ctl(Of TextBox)("TextBox5").Text)
                         ' Button34 starts disabled; Job02 expects it to become enabled after
                         ' settings change and disabled again once clicked, and that click writes
                         ' pic_ht's sibling file pic_art.ini.
                         Assert.False(h.Ctl(Of Button)("Button34").Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job02_SavedSettingsComeBackAtTheNextStart()
        ' dir is captured from the first run so that the second Run, given the same folder, starts
        ' in the working directory where pic_art.ini was written and reads the settings back.
        Dim dir As String = Nothing
        FormHost.Run(Sub(h)
                         dir = h.Dir
                         ' The Japanese text in this path and in TextBox4's checks that non-ASCII
                         ' values survive being written to the file and read back unchanged.
                         h.Ctl(Of TextBox)("TextBox3").Text = "/tmp/写真"
                         h.Ctl(Of CheckBox)("CheckBox2").Checked = True
                         h.Ctl(Of NumericUpDown)("NumericUpDown4").Value = 48
                         h.Ctl(Of CheckBox)("CheckBox9").Checked = True
                         h.Ctl(Of TextBox)("TextBox5").Text = "cache2"
                         h.Ctl(Of CheckBox)("CheckBox3").Checked = True
                         h.Ctl(Of CheckBox)("CheckBox5").Checked = True
                         h.Ctl(Of CheckBox)("CheckBox8").Checked = True
                         h.Ctl(Of CheckBox)("CheckBox7").Checked = True
                         h.Ctl(Of NumericUpDown)("NumericUpDown3").Value = 3
                         h.Ctl(Of NumericUpDown)("NumericUpDown1").Value = 12
                         h.Ctl(Of NumericUpDown)("NumericUpDown2").Value = 14
                         h.Ctl(Of TextBox)("TextBox4").Text = "/tmp/絵.jpg"
                         h.Ctl(Of CheckBox)("CheckBox1").Checked = True
                         h.Ctl(Of CheckBox)("CheckBox4").Checked = False
                         h.Ctl(Of NumericUpDown)("NumericUpDown5").Value = 70
                         h.Ctl(Of NumericUpDown)("NumericUpDown6").Value = 9
                         h.Ctl(Of NumericUpDown)("NumericUpDown9").Value = 5
                         h.Ctl(Of NumericUpDown)("NumericUpDown10").Value = 6
                         h.Ctl(Of CheckBox)("CheckBox12").Checked = True
                         h.Ctl(Of NumericUpDown)("NumericUpDown7").Value = 3000
                         h.Ctl(Of RadioButton)("RadioButton2").Checked = True
                         Assert.True(h.Ctl(Of Button)("Button34").Enabled)
                         h.Click("Button34")
                         Assert.False(h.Ctl(Of Button)("Button34").Enabled)
                     End Sub)
        ' Run returns only after its thread has joined and the form has been disposed, so the file
        ' is complete by the time it is read here.
        Dim text As String = File.ReadAllText(Path.Combine(dir, "pic_art.ini"))
        ' get_ini_keys yields section.key strings; only the first two dot-separated parts are
        ' checked, each as "[section]" and "key=" anywhere in the text, not that the key sits
        ' under that section.
        For Each key As String In New Form1().get_ini_keys()
            Dim part() As String = key.Split("."c)
            Assert.Contains("[" & part(0) & "]", text)
            Assert.Contains(part(1) & "=", text)
        Next
        ' Passing dir makes FormHost use the existing folder instead of a fresh temporary one, so
        ' this second form loads the file the first run saved.
        FormHost.Run(Sub(h)
                         Assert.Equal("/tmp/写真", h.Ctl(Of TextBox)("TextBox3").Text)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox2").Checked)
                         Assert.Equal(48D, h.Ctl(Of NumericUpDown)("NumericUpDown4").Value)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox9").Checked)
                         Assert.Equal("cache2", h.Ctl(Of TextBox)("TextBox5").Text)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox3").Checked)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox5").Checked)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox8").Checked)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox7").Checked)
                         Assert.Equal(3D, h.Ctl(Of NumericUpDown)("NumericUpDown3").Value)
                         Assert.Equal(12D, h.Ctl(Of NumericUpDown)("NumericUpDown1").Value)
                         Assert.Equal(14D, h.Ctl(Of NumericUpDown)("NumericUpDown2").Value)
                         Assert.Equal("/tmp/絵.jpg", h.Ctl(Of TextBox)("TextBox4").Text)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox1").Checked)
                         Assert.False(h.Ctl(Of CheckBox)("CheckBox4").Checked)
                         Assert.Equal(70D, h.Ctl(Of NumericUpDown)("NumericUpDown5").Value)
                         Assert.Equal(9D, h.Ctl(Of NumericUpDown)("NumericUpDown6").Value)
                         Assert.Equal(5D, h.Ctl(Of NumericUpDown)("NumericUpDown9").Value)
                         Assert.Equal(6D, h.Ctl(Of NumericUpDown)("NumericUpDown10").Value)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox12").Checked)
                         Assert.Equal(3000D, h.Ctl(Of NumericUpDown)("NumericUpDown7").Value)
                         Assert.Contains("最大3000ピクセル", h.Ctl(Of Label)("Label41").Text)
                         Assert.True(h.Ctl(Of RadioButton)("RadioButton2").Checked)
                     End Sub, dir)
    End Sub

    <Fact>
    Public Sub Job03_ChooseThePhotoFolderAndTheSourcePicture()
        FormHost.Run(Sub(h)
                         Dim folder As String = WritePhotos(h.Dir)
                         ' The answer is queued before the click because PerformClick opens the
                         ' folder dialog modally and does not return until FormHost's timer has
                         ' answered it.
                         h.Expect(FormHost.ChooseFolder(folder))
                         h.Click("Button12")
                         Assert.Equal(folder, h.Ctl(Of TextBox)("TextBox3").Text)
                         Dim source As String = Path.Combine(folder, "a.jpg")
                         h.Expect(FormHost.ChooseFile(source))
                         h.Click("Button14")
                         Assert.Equal(source, h.Ctl(Of TextBox)("TextBox4").Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job04_CountPhotosWithAndWithoutSubfolders()
        FormHost.Run(Sub(h)
                         Dim folder As String = WritePhotos(h.Dir)
                         ' d.jpg sits one level down, so the expected count is 3 with CheckBox2
                         ' off and 4 with it on.
                         FormHost.WritePhoto(Path.Combine(folder, "sub", "d.jpg"), DarkRed)
                         h.Ctl(Of TextBox)("TextBox3").Text = folder
                         h.Click("Button1")
                         Assert.Equal("3", h.Ctl(Of Label)("Label1").Text)
                         h.Ctl(Of CheckBox)("CheckBox2").Checked = True
                         h.Click("Button1")
                         Assert.Equal("4", h.Ctl(Of Label)("Label1").Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job05_PaletteCachesColourAndThumbnailOfEachPhoto()
        FormHost.Run(Sub(h)
                         Dim folder As String = WritePhotos(h.Dir)
                         h.BuildPalette(folder)
                         For Each name As String In {"a", "b", "c"}
                             ' The cache is expected in thumb_cache under the photo folder,
                             ' TextBox5's default from Job01; each photo gets a .rgb colour file
                             ' and a 32 x 32 PNG thumbnail named after its full file name.
                             Assert.True(File.Exists(Path.Combine(folder, "thumb_cache", name & ".jpg.rgb")))
                             Using png As New Bitmap(Path.Combine(folder, "thumb_cache", name & ".jpg_32.png"))
                                 Assert.Equal(New Size(32, 32), png.Size)
                             End Using
                         Next
                         ' The .rgb file is read as comma-separated R,G,B numbers; b.jpg is the
                         ' DarkGreen photo, and Near allows for the colour error JPEG brings.
                         Dim rgb() As String = File.ReadAllText(Path.Combine(folder, "thumb_cache", "b.jpg.rgb")).Trim().Split(","c)
                         Assert.True(Near(Color.FromArgb(CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))), DarkGreen))
                         ' With three photos the last index is 2; Job06 shows "1/2" once TrackBar1
                         ' is at 1, so the label pairs the current position with that last index.
                         Assert.Equal("2/2", h.Ctl(Of Label)("Label1").Text)
                         Assert.True(Near(Cell(h, 0), DarkRed))
                         Assert.True(Near(Cell(h, 1), DarkGreen))
                         Assert.Equal(Color.Black.ToArgb(), Cell(h, 2).ToArgb())
                         Assert.True(h.Ctl(Of Button)("Button2").Enabled)
                         Assert.True(h.Ctl(Of Button)("Button15").Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job06_BrowsePhotosWithButtonsAndPaletteClicks()
        FormHost.Run(Sub(h)
                         h.Click("Button8")
                         ' Button8 before any palette exists is expected to leave TrackBar1 at 0.
                         Assert.Equal(0, h.Ctl(Of TrackBar)("TrackBar1").Value)
                         h.BuildPalette(WritePhotos(h.Dir))
                         ' photo reads a pixel of PictureBox1 afresh on each call, since each
                         ' navigation may replace its Image.
                         Dim photo As Func(Of Color) = Function() CType(h.Ctl(Of PictureBox)("PictureBox1").Image, Bitmap).GetPixel(5, 5)
                         h.Click("Button8")
                         Assert.Equal(1, h.Ctl(Of TrackBar)("TrackBar1").Value)
                         Assert.Equal("1/2", h.Ctl(Of Label)("Label1").Text)
                         Assert.True(Near(photo(), DarkGreen))
                         h.Click("Button7")
                         Assert.True(Near(photo(), DarkRed))
                         ' A left button press at (25, 5) on PictureBox2 falls in palette cell 2
                         ' (see Cell), which is expected to select c.jpg, the DarkBlue photo.
                         h.Raise("PictureBox2", "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 25, 5, 0))
                         Assert.Equal("x:25,y:5,idx:2", h.Ctl(Of Label)("Label3").Text)
                         Assert.Equal(2, h.Ctl(Of TrackBar)("TrackBar1").Value)
                         Assert.True(Near(photo(), DarkBlue))
                         h.Ctl(Of CheckBox)("CheckBox8").Checked = True
                         h.Click("Button9")
                         Dim c As Color = photo()
                         ' With CheckBox8 on the picture is expected to be grey: equal channels,
                         ' and above 5 so that a blank black image would not pass.
                         Assert.True(c.R = c.G AndAlso c.G = c.B AndAlso c.R > 5)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job07_PaletteRedrawsInBrightnessOrderAndBack()
        FormHost.Run(Sub(h)
                         ' By file name a.jpg is light (200), b.jpg dark (20) and c.jpg middle
                         ' (100), so the two orders put different photos in the first cells.
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(200, 200, 200), Color.FromArgb(20, 20, 20), Color.FromArgb(100, 100, 100))
                         h.BuildPalette(folder)
                         Dim order As CheckBox = h.Ctl(Of CheckBox)("CheckBox6")
                         order.Checked = False
                         Assert.Equal("ファイル名順", order.Text)
                         Assert.True(Near(Cell(h, 0), Color.FromArgb(20, 20, 20)))
                         Assert.True(Near(Cell(h, 1), Color.FromArgb(100, 100, 100)))
                         order.Checked = True
                         Assert.Equal("明るさ順", order.Text)
                         Assert.True(Near(Cell(h, 0), Color.FromArgb(200, 200, 200)))
                         Assert.True(Near(Cell(h, 1), Color.FromArgb(20, 20, 20)))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job08_ClearLogPalettePhotoResultAndSource()
        FormHost.Run(Sub(h)
                         ' Thumbnails stay off here; an 8 x 6 red source is enough, since only the
                         ' clearing buttons are under test.
                         BuildMosaicOfPhotos(h, 8, 6, False, Color.Red)
                         h.Ctl(Of TextBox)("TextBox2").Text = "log"
                         h.Click("Button3")
                         Assert.Equal("", h.Ctl(Of TextBox)("TextBox2").Text)
                         h.Click("Button9")
                         h.Click("Button6")
                         ' An ARGB of 0 is transparent black; PictureBox1 must still hold a bitmap
                         ' after Button6, because casting a missing Image gives Nothing and
                         ' GetPixel would then throw.
                         Assert.Equal(0, CType(h.Ctl(Of PictureBox)("PictureBox1").Image, Bitmap).GetPixel(5, 5).ToArgb())
                         h.Click("Button2")
                         h.Click("Button5")
                         ' Button2 starts the palette worker again; waiting on CheckBox11 lets it
                         ' finish before pic_ht is counted.
                         h.WaitUntil(Function() Not h.Ctl(Of CheckBox)("CheckBox11").Checked)
                         ' pic_ht is read through FormHost.Field, which walks up the base types to
                         ' find a private field; after the rebuild it is expected to hold one
                         ' entry per photo.
                         Assert.Equal(3, CType(FormHost.Field(h.Form, "pic_ht"), Hashtable).Count)
                         h.Click("Button5")
                         Assert.Equal(0, CType(FormHost.Field(h.Form, "pic_ht"), Hashtable).Count)
                         ' Cell 0 is expected to be transparent black (ARGB 0) once the palette
                         ' has been cleared.
                         Assert.Equal(0, Cell(h, 0).ToArgb())
                         h.Click("Button19")
                         ' Button19 is expected to drop bmp_result, and Button22 both the shown
                         ' source picture and the src_bmp field.
                         Assert.Null(FormHost.Field(h.Form, "bmp_result"))
                         h.Click("Button22")
                         Assert.Null(h.Ctl(Of PictureBox)("PictureBox5").Image)
                         Assert.Null(FormHost.Field(h.Form, "src_bmp"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job09_ColourCountsInMessageBoxes()
        FormHost.Run(Sub(h)
                         ' Red and blue stripes give the source exactly two colours, which the
                         ' third message states; thumbnails are on so that Button24 has a
                         ' thumbnail mosaic to count.
                         BuildMosaicOfPhotos(h, 8, 6, True, Color.Red, Color.Blue)
                         For Each b As String In {"Button26", "Button21", "Button16", "Button18", "Button24"}
                             h.Expect(FormHost.Press(DialogResult.OK))
                             h.Click(b)
                         Next
                         ' Messages gets one text per answered dialog whose form has a msgbox_text
                         ' field, so five texts mean every button's box was seen.
                         h.WaitUntil(Function() h.Messages.Count = 5)
                         ' The photo is 40 x 30 (WritePhoto's default) and JPEG makes its colour
                         ' count unpredictable, hence a pattern; the palette has 3 colours, one
                         ' per photo; 256 x 192 is the 8 x 6 source with each block a 32 pixel
                         ' thumbnail.
                         Assert.Matches("^40x30,\d+色あります$", h.Messages(0))
                         Assert.Equal("3色あります", h.Messages(1))
                         Assert.Equal("8x6,2色あります", h.Messages(2))
                         Assert.Matches("^8x6,\d+色あります$", h.Messages(3))
                         Assert.Matches("^256x192,\d+色あります$", h.Messages(4))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job10_LoadShrinkAndGrayTheSourcePicture()
        FormHost.Run(Sub(h)
                         h.Ctl(Of TextBox)("TextBox4").Text = Path.Combine(h.Dir, "missing.png")
                         ' A missing file is expected to leave PictureBox5 empty rather than make
                         ' the test fail.
                         h.Click("Button13")
                         Assert.Null(h.Ctl(Of PictureBox)("PictureBox5").Image)
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 40, 24, Color.Red)
                         h.Ctl(Of TextBox)("TextBox4").Text = source
                         h.Click("Button13")
                         Dim shown As Func(Of Bitmap) = Function() CType(h.Ctl(Of PictureBox)("PictureBox5").Image, Bitmap)
                         Assert.Equal(Color.Red.ToArgb(), shown().GetPixel(1, 1).ToArgb())
                         h.Ctl(Of NumericUpDown)("NumericUpDown5").Value = 20
                         h.Click("Button27")
                         ' With NumericUpDown5 at 20 the 40 x 24 picture shrinks to width 20 and
                         ' keeps its shape, so the height is 24 × 20 / 40 = 12.
                         Assert.Equal(New Size(20, 12), shown().Size)
                         h.Click("Button11")
                         ' Pure red greys to 76 on every channel, which is 255 × 0.299 = 76.2 cut
                         ' to an integer, the red weight of the common luma formula.
                         Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb(), shown().GetPixel(1, 1).ToArgb())
                         h.Ctl(Of CheckBox)("CheckBox8").Checked = True
                         h.Click("Button13")
                         ' With CheckBox8 on, reloading is expected to give back the full 40 x 24
                         ' size with the grey already applied, without Button11.
                         Assert.Equal(New Size(40, 24), shown().Size)
                         Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb(), shown().GetPixel(1, 1).ToArgb())
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job11_MosaicIsBuiltFromThePaletteAndCarriesTheName()
        FormHost.Run(Sub(h)
                         BuildMosaicOfPhotos(h, 40, 24, False, Color.Red, Color.Blue)
                         Dim result As Bitmap = CType(FormHost.Field(h.Form, "bmp_result"), Bitmap)
                         Assert.Equal(New Size(40, 24), result.Size)
                         ' top left is a dark red photo's colour, top right a dark blue one's
                         Assert.True(Near(result.GetPixel(2, 2), DarkRed))
                         ' x = 37 lies in the right-hand blue stripe, which WritePicture starts at
                         ' 40 × 1 \ 2 = 20.
                         Assert.True(Near(result.GetPixel(37, 2), DarkBlue))
                         ' the photos are dark: bright pixels are the program's name
                         Dim bright As Integer = 0
                         For y As Integer = 0 To result.Height - 1
                             For x As Integer = 0 To result.Width - 1
                                 Dim c As Color = result.GetPixel(x, y)
                                 If c.R > 200 AndAlso c.G > 200 AndAlso c.B > 200 Then bright += 1
                             Next
                         Next
                         ' The count goes into the failure message so that a near miss shows how
                         ' many bright pixels were found.
                         Assert.True(bright > 20, "name pixels: " & bright)
                         Assert.True(h.Ctl(Of Button)("Button15").Enabled)
                         ' Button17 is expected to replace bmp_result with an image whose top-left
                         ' pixel is exactly the source's red, so the field is fetched again.
                         h.Click("Button17")
                         result = CType(FormHost.Field(h.Form, "bmp_result"), Bitmap)
                         Assert.Equal(Color.Red.ToArgb(), result.GetPixel(2, 2).ToArgb())
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job12_OutputSizeSettingsUpdateTheirLabels()
        FormHost.Run(Sub(h)
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 40, 24, Color.Red)
                         h.Ctl(Of TextBox)("TextBox4").Text = source
                         h.Click("Button13")
                         h.Ctl(Of NumericUpDown)("NumericUpDown4").Value = 40
                         ' The expected labels follow these products: 2000 / 40 = 50 with
                         ' NumericUpDown7 at its default, 4000 / 40 = 100 once it is 4000, 40 × 5
                         ' = 200 and 40 × 8 = 320 from NumericUpDown9 and NumericUpDown10, and 400
                         ' is 40 × 10.
                         Assert.Equal("最大50枚", h.Ctl(Of Label)("Label44").Text)
                         Assert.Equal("現在400px", h.Ctl(Of Label)("Label46").Text)
                         h.Ctl(Of NumericUpDown)("NumericUpDown7").Value = 4000
                         Assert.Contains("最大4000ピクセル", h.Ctl(Of Label)("Label41").Text)
                         Assert.Equal("最大100枚", h.Ctl(Of Label)("Label45").Text)
                         h.Ctl(Of NumericUpDown)("NumericUpDown9").Value = 5
                         Assert.Equal("現在200px", h.Ctl(Of Label)("Label46").Text)
                         h.Ctl(Of NumericUpDown)("NumericUpDown10").Value = 8
                         Assert.Equal("現在320px", h.Ctl(Of Label)("Label47").Text)
                         Assert.Equal("出力個数：横5個x縦5個", h.Ctl(Of Label)("Label51").Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job13_SavePicturesAsBmp()
        FormHost.Run(Sub(h)
                         BuildMosaicOfPhotos(h, 8, 6, True, Color.Red)
                         ' Button9 is clicked first so that PictureBox1 shows a photo before the
                         ' save buttons run.
                         h.Click("Button9")
                         ' Expected sizes: 32 x 32 as in Job05's thumbnails, 400 x 300 is the 40 x
                         ' 30 photo times 10, 8 x 6 is the source size, and 256 x 192 is the
                         ' thumbnail mosaic of Job09.
                         Dim sizes As New Dictionary(Of String, Size) From {
                             {"Button4", New Size(32, 32)}, {"Button10", New Size(400, 300)}, {"Button20", New Size(8, 6)},
                             {"Button23", New Size(256, 192)}, {"Button28", New Size(8, 6)}}
                         For Each b As String In sizes.Keys
                             h.Expect(FormHost.ChooseFile(Path.Combine(h.Dir, b & ".png")))
                             h.Click(b)
                             ' The dialog is given a .png name but the test opens the .bmp one, so
                             ' each save is expected to store the file under a .bmp extension.
                             Using saved As New Bitmap(Path.Combine(h.Dir, b & ".bmp"))
                                 Assert.Equal(sizes(b), saved.Size)
                             End Using
                         Next
                         ' After saving, result_save and thumb_result_save are expected to be
                         ' False; Job17 shows that an unsaved thumbnail result makes exit ask
                         ' first.
                         Assert.False(CBool(FormHost.Field(h.Form, "result_save")))
                         Assert.False(CBool(FormHost.Field(h.Form, "thumb_result_save")))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job14_FindAThumbnailInAMosaic()
        FormHost.Run(Sub(h)
                         Dim thumb As String = Path.Combine(h.Dir, "t.png")
                         ' WritePicture starts the stripes at 8 × i \ 3, that is 0, 2 and 5, so
                         ' red covers x 0–1, lime 2–4 and blue 5–7; the lime and blue stop the
                         ' thumbnail from matching the all-red background blocks.
                         FormHost.WritePicture(thumb, Imaging.ImageFormat.Png, 8, 6, Color.Red, Color.Lime, Color.Blue)
                         Dim mosaic As String = Path.Combine(h.Dir, "m.bmp")
                         ' The 24 x 12 mosaic is 3 x 2 blocks of 8 x 6; the copies at (8, 0) and
                         ' (16, 6) fill blocks x=1,y=0 and x=2,y=1, the two FOUND lines expected
                         ' in the log.
                         Using bmp As New Bitmap(24, 12), t As New Bitmap(thumb), g As Graphics = Graphics.FromImage(bmp)
                             g.Clear(Color.Red)
                             g.DrawImageUnscaled(t, 8, 0)
                             g.DrawImageUnscaled(t, 16, 6)
                             bmp.Save(mosaic, Imaging.ImageFormat.Bmp)
                         End Using
                         h.Expect(FormHost.ChooseFile(mosaic))
                         h.Click("Button29")
                         h.Expect(FormHost.ChooseFile(thumb))
                         h.Click("Button30")
                         ' Label15 and Label16 are expected to show the loaded thumbnail's width
                         ' and height.
                         Assert.Equal("8", h.Ctl(Of Label)("Label15").Text)
                         Assert.Equal("6", h.Ctl(Of Label)("Label16").Text)
                         h.Click("Button31")
                         Dim log As String = h.Ctl(Of TextBox)("TextBox2").Text
                         Assert.Contains("FOUND:x=1,y=0", log)
                         Assert.Contains("FOUND:x=2,y=1", log)
                         Assert.Contains("2箇所のブロックが見つかりました", log)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job15_LogGoesToTheClipboard()
        FormHost.Run(Sub(h)
                         h.Ctl(Of TextBox)("TextBox2").Text = "ログ行"
                         h.Click("Button33")
                         ' Clipboard access needs an STA thread, which FormHost.Run sets up for
                         ' the form's thread.
                         Assert.Equal("ログ行", Clipboard.GetText())
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job16_VersionAndMemoryInformation()
        FormHost.Run(Sub(h)
                         ' Two answers are queued because the link and Button25 each open one
                         ' message box.
                         h.Expect(FormHost.Press(DialogResult.OK))
                         Dim link As LinkLabel = h.Ctl(Of LinkLabel)("LinkLabel1")
                         ' LinkLabel has no public way to fire a link click, so Raise invokes the
                         ' protected OnLinkClicked with the label's first link.
                         h.Raise("LinkLabel1", "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
                         h.Expect(FormHost.Press(DialogResult.OK))
                         h.Click("Button25")
                         h.WaitUntil(Function() h.Messages.Count = 2)
                         Assert.Equal("Version 0.05", h.Messages(0))
                         Assert.Contains("合計物理メモリ:", h.Messages(1))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job17_ExitAsksWhileAThumbnailMosaicIsUnsaved()
        FormHost.Run(Sub(h)
                         ' A 4 x 3 source keeps the mosaic small, and thumbnails on leave a
                         ' thumbnail result that has not been saved.
                         BuildMosaicOfPhotos(h, 4, 3, True, Color.Red)
                         ' Cancel should keep the form open with the warning recorded; the second
                         ' click, answered OK, should close it, which shows as Visible turning
                         ' False.
                         h.Expect(FormHost.Press(DialogResult.Cancel))
                         h.Click("Button35")
                         Assert.Equal("結果画像を保存していませんが、終了してもよろしいですか？", h.Messages(0))
                         Assert.True(h.Form.Visible)
                         h.Expect(FormHost.Press(DialogResult.OK))
                         h.Click("Button35")
                         Assert.False(h.Form.Visible)
                     End Sub)
    End Sub

End Class
