Imports System.IO

Public Class RuleTests

    <Fact>
    Public Sub IniWithoutSomeKeysReadsThemAsDefaults()
        FormHost.Run(Sub(h)
                         ' The file uses bare line feeds and sets only pic.path and art.bgcolor,
                         ' so every other key must still come back with its type's default.
                         File.WriteAllText(Path.Combine(h.Dir, "pic_art.ini"), "[pic]" & vbLf & "path=/tmp/x" & vbLf & "[art]" & vbLf & "bgcolor=1" & vbLf)
                         ' ht starts as Nothing, so the later lookups only work if read_ini_file
                         ' hands back a filled table through this argument.
                         Dim ht As Hashtable = Nothing
                         Assert.True(h.Form.read_ini_file(ht))
                         Assert.Equal("/tmp/x", ht("pic.path.str"))
                         Assert.Equal(1, ht("art.bgcolor.int"))
                         ' Absent keys take defaults from the suffix of their name: 0 for .int, an
                         ' empty string for .str and False for .bool.
                         Assert.Equal(0, ht("thumb.size.int"))
                         Assert.Equal("", ht("pallet.cachedir.str"))
                         Assert.Equal(False, ht("art.divflag.bool"))
                         ' Matching the count to get_ini_keys means the table holds one entry per
                         ' known key, with none missing and none added from the file.
                         Assert.Equal(h.Form.get_ini_keys().Length, ht.Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PaletteCacheIsReadBackUnlessARebuildIsAsked()
        FormHost.Run(Sub(h)
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(120, 0, 0), Color.FromArgb(0, 100, 0))
                         ' The first build writes a .rgb cache beside each photo's thumbnail,
                         ' under thumb_cache.
                         h.BuildPalette(folder)
                         Dim rgb As String = Path.Combine(folder, "thumb_cache", "a.jpg.rgb")
                         ' The cache is overwritten with 1,2,250, a colour far from the photo's
                         ' (120,0,0). If cell 0 shows it, the second build read the cache and did
                         ' not read the photo again.
                         File.WriteAllText(rgb, "1,2,250" & vbCrLf)
                         h.BuildPalette(folder)
                         Assert.Equal(Color.FromArgb(1, 2, 250).ToArgb(), JobTests.Cell(h, 0).ToArgb())
                         ' Checking CheckBox3 asks for a rebuild, so the next build ignores the
                         ' cache, takes the photo's own colour again and rewrites the .rgb file.
                         h.Ctl(Of CheckBox)("CheckBox3").Checked = True
                         h.BuildPalette(folder)
                         Assert.True(JobTests.Near(JobTests.Cell(h, 0), Color.FromArgb(120, 0, 0)))
                         ' The old cache text no longer being there proves the rebuild wrote over
                         ' the file.
                         Assert.NotEqual("1,2,250", File.ReadAllText(rgb).Trim())
                     End Sub)
    End Sub

    <Fact>
    Public Sub BrightnessOrderAfterAGrayPhotoFallsBackToFileNameOrder()
        FormHost.Run(Sub(h)
                         ' Grays 60 and 6 come first in file-name order, never in brightness order; the
                         ' last cell drawn holds the black position marker.
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(200, 0, 0), Color.FromArgb(0, 0, 60), Color.FromArgb(0, 120, 0))
                         h.BuildPalette(folder)
                         h.Ctl(Of CheckBox)("CheckBox8").Checked = True
                         ' Button8 raises a dialog, and the OK queued just before answers it.
                         h.Click("Button8")
                         h.Expect(FormHost.Press(DialogResult.OK))
                         Dim order As CheckBox = h.Ctl(Of CheckBox)("CheckBox6")
                         ' Unchecking the order box is expected to be refused. One warning is
                         ' shown, the form stays open and the box is checked again.
                         order.Checked = False
                         Assert.Contains("安全のためファイル名順に並び替えます", Assert.Single(h.Messages))
                         Assert.True(h.Form.Visible)
                         Assert.True(order.Checked)
                         ' The two grays must fill cells 0 and 1 in file-name order, not in
                         ' brightness order.
                         Assert.True(JobTests.Near(JobTests.Cell(h, 0), Color.FromArgb(60, 60, 60)))
                         Assert.True(JobTests.Near(JobTests.Cell(h, 1), Color.FromArgb(6, 6, 6)))
                     End Sub)
    End Sub

    <Fact>
    Public Sub PaletteBuildReportsAMissingFolderAndStopsOnASecondClick()
        FormHost.Run(Sub(h)
                         ' A folder that does not exist gets a report in TextBox2 rather than an
                         ' exception.
                         h.Ctl(Of TextBox)("TextBox3").Text = Path.Combine(h.Dir, "none")
                         h.Click("Button2")
                         Assert.Contains("ファイルがありません", h.Ctl(Of TextBox)("TextBox2").Text)
                         Dim folder As String = Path.Combine(h.Dir, "photos")
                         ' Thirty photos with red values 0, 8, …, 232 give the build enough work
                         ' to still be running when the second click arrives.
                         For i As Integer = 0 To 29
                             FormHost.WritePhoto(Path.Combine(folder, i & ".jpg"), Color.FromArgb(i * 8, 0, 0))
                         Next
                         h.Ctl(Of TextBox)("TextBox3").Text = folder
                         Dim build As Button = h.Ctl(Of Button)("Button2")
                         h.Click("Button2")
                         ' While a build runs, Button2's caption changes, so the same button stops
                         ' it.
                         Assert.Equal("パレット生成を中断", build.Text)
                         h.Click("Button2")
                         ' Button2 is enabled again only after the build ends, and its caption
                         ' goes back to the start label.
                         h.WaitUntil(Function() build.Enabled)
                         Assert.Equal("フォルダ内の写真ファイルから近似色/サムネイルキャッシュを生成", build.Text)
                         ' Between 1 and 29 caches out of 30 shows the stop took effect partway
                         ' through the run.
                         Assert.InRange(Directory.GetFiles(Path.Combine(folder, "thumb_cache"), "*.rgb").Length, 1, 29)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ColourMarginWidensTheThumbnailChoice()
        FormHost.Run(Sub(h)
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(200, 0, 0), Color.FromArgb(160, 0, 0), Color.FromArgb(0, 0, 200))
                         h.BuildPalette(folder)
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         ' The 16 x 12 source is a flat (200,0,0), which exactly matches the first
                         ' photo.
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 16, 12, Color.FromArgb(200, 0, 0))
                         h.Ctl(Of CheckBox)("CheckBox1").Checked = True
                         Dim count As Func(Of Color, Integer) =
                             Function(want)
                                 ' Each sample is taken at the centre of a 32-pixel cell. For
                                 ' example, cell (15,11) is read at (496,368).
                                 Dim mosaic As Bitmap = CType(FormHost.Field(h.Form, "bmp_thumb_result"), Bitmap)
                                 Dim n As Integer = 0
                                 For y As Integer = 0 To 11
                                     For x As Integer = 0 To 15
                                         If JobTests.Near(mosaic.GetPixel(x * 32 + 16, y * 32 + 16), want) Then n += 1
                                     Next
                                 Next
                                 Return n
                             End Function
                         ' With a margin of 0, only the exact match (200,0,0) may be used, so
                         ' (160,0,0) must never appear.
                         h.Ctl(Of NumericUpDown)("NumericUpDown6").Value = 0
                         h.BuildMosaic(source)
                         Assert.Equal(0, count(Color.FromArgb(160, 0, 0)))
                         ' A margin of 20 lets the nearby red (160,0,0) be picked as well, while
                         ' blue (0,0,200) stays out of range.
                         h.Ctl(Of NumericUpDown)("NumericUpDown6").Value = 20
                         h.BuildMosaic(source)
                         Assert.True(count(Color.FromArgb(160, 0, 0)) > 0)
                         Assert.Equal(0, count(Color.FromArgb(0, 0, 200)))
                     End Sub)
    End Sub

    <Fact>
    Public Sub ThumbnailMosaicIsSplitIntoSheetsOnTheChosenBackground()
        FormHost.Run(Sub(h)
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(0, 0, 120))
                         h.BuildPalette(folder)
                         h.Ctl(Of CheckBox)("CheckBox1").Checked = True
                         h.Ctl(Of CheckBox)("CheckBox12").Checked = True
                         ' These settings give sheets of 32 x 24, which is 8 x 4 by 8 x 3. A 10 x
                         ' 5 source then needs 3 sheets across and 2 down, six files in all.
                         h.Ctl(Of NumericUpDown)("NumericUpDown4").Value = 8
                         h.Ctl(Of NumericUpDown)("NumericUpDown9").Value = 3
                         h.Ctl(Of NumericUpDown)("NumericUpDown10").Value = 4
                         h.Ctl(Of RadioButton)("RadioButton2").Checked = True
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 10, 5, Color.Blue)
                         Dim out As String = Path.Combine(h.Dir, "out")
                         Directory.CreateDirectory(out)
                         ' Answering No to the save prompt must leave the output folder empty.
                         h.Expect(FormHost.Press(DialogResult.No))
                         h.BuildMosaic(source)
                         Assert.Contains("1枚あたり32 x 24ピクセルの画像を確保できました", h.Messages(0))
                         Assert.Contains("(画像枚数 横3枚×縦2枚)", h.Messages(0))
                         Assert.Empty(Directory.GetFiles(out))
                         For Each bg As Color In {Color.Black, Color.White}
                             ' The same six sheets are saved once per background. Each pass checks
                             ' that the chosen background shows in the unused area.
                             h.Ctl(Of RadioButton)(If(bg = Color.White, "RadioButton1", "RadioButton2")).Checked = True
                             h.Expect(FormHost.Press(DialogResult.Yes))
                             ' The chosen name sheet.bmp becomes sheet_ files with a suffix, and
                             ' the glob below counts them.
                             h.Expect(FormHost.ChooseFile(Path.Combine(out, "sheet.bmp")))
                             h.Click("Button15")
                             ' CheckBox10 stays checked while work is in progress, so the wait
                             ' lasts until the save has finished as well as the button being
                             ' enabled again.
                             h.WaitUntil(Function() h.Ctl(Of Button)("Button15").Enabled AndAlso Not h.Ctl(Of CheckBox)("CheckBox10").Checked)
                             Assert.Equal(6, Directory.GetFiles(out, "sheet_*.bmp").Length)
                             Using sheet As New Bitmap(Path.Combine(out, "sheet_2.bmp"))
                                 Assert.Equal(New Size(32, 24), sheet.Size)
                                 Assert.True(JobTests.Near(sheet.GetPixel(4, 4), Color.FromArgb(0, 0, 120)))
                                 ' On sheet_2, x = 4 must be photo and x = 28 background. This
                                 ' fits the third sheet across holding only the last 2 of the 10
                                 ' columns, 16 pixels wide.
                                 Assert.Equal(bg.ToArgb(), sheet.GetPixel(28, 4).ToArgb())
                             End Using
                         Next
                         ' After the sheets have been written, the pending-save flag is cleared.
                         Assert.False(CBool(FormHost.Field(h.Form, "thumb_result_save")))
                     End Sub)
    End Sub

    <Fact>
    Public Sub ExitWhileBuildingAsksAndASecondClickStopsTheBuild()
        FormHost.Run(Sub(h)
                         Dim folder As String = FormHost.WritePhotos(h.Dir, Color.FromArgb(0, 0, 120))
                         h.BuildPalette(folder)
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         ' A 200 x 150 source keeps the build running long enough to try Exit
                         ' while it works.
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 200, 150, Color.Blue)
                         h.Ctl(Of TextBox)("TextBox4").Text = source
                         h.Click("Button13")
                         Dim build As Button = h.Ctl(Of Button)("Button15")
                         h.Click("Button15")
                         Assert.Equal("作成を中止する", build.Text)
                         ' Cancel answers the exit prompt, so the form stays open and the build
                         ' keeps going.
                         h.Expect(FormHost.Press(DialogResult.Cancel))
                         h.Click("Button35")
                         Assert.Equal("画像を生成中ですが、終了してもよろしいですか？", h.Messages(0))
                         Assert.True(h.Form.Visible)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox10").Checked)
                         ' A second click on the build button stops the build, and the caption
                         ' returns to its start text.
                         h.Click("Button15")
                         h.WaitUntil(Function() build.Enabled)
                         Assert.Equal("写真で絵画を生成", build.Text)
                         ' The last row of the 150-row result is still fully transparent, so the
                         ' stopped build never drew it.
                         Assert.Equal(0, CType(FormHost.Field(h.Form, "bmp_result"), Bitmap).GetPixel(0, 149).A)
                         ' With no build running, Exit closes the form without asking again, which
                         ' leaves exactly one message.
                         h.Click("Button35")
                         Assert.False(h.Form.Visible)
                         Assert.Equal(1, h.Messages.Count)
                     End Sub)
    End Sub

End Class
