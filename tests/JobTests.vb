Imports System.IO

Public Class JobTests
    Private Shared ReadOnly DarkRed As Color = Color.FromArgb(120, 0, 0)
    Private Shared ReadOnly DarkGreen As Color = Color.FromArgb(0, 100, 0)
    Private Shared ReadOnly DarkBlue As Color = Color.FromArgb(0, 0, 120)

    ''' <summary>Writes three dark photos into dir/photos and returns that folder.</summary>
    Private Shared Function WritePhotos(dir As String) As String
        Dim folder As String = Path.Combine(dir, "photos")
        FormHost.WritePhoto(Path.Combine(folder, "a.jpg"), DarkRed)
        FormHost.WritePhoto(Path.Combine(folder, "b.jpg"), DarkGreen)
        FormHost.WritePhoto(Path.Combine(folder, "c.jpg"), DarkBlue)
        Return folder
    End Function

    <Fact>
    Public Sub Job01_StartShowsTheFormAfterItsLoad()
        FormHost.Run(Sub(h)
                         Assert.True(h.Form.Visible)
                         Assert.Contains("最大2000ピクセル", h.Ctl(Of Label)("Label41").Text)
                         Assert.Equal(CDec(2000), h.Ctl(Of NumericUpDown)("NumericUpDown7").Value)
                         Assert.Equal("thumb_cache", h.Ctl(Of TextBox)("TextBox5").Text)
                         Assert.False(h.Ctl(Of Button)("Button34").Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Job02_SavedSettingsComeBackAtTheNextStart()
        Dim dir As String = Nothing
        FormHost.Run(Sub(h)
                         dir = h.Dir
                         h.Ctl(Of TextBox)("TextBox3").Text = "/tmp/写真"
                         h.Ctl(Of CheckBox)("CheckBox2").Checked = True
                         h.Ctl(Of NumericUpDown)("NumericUpDown4").Value = 48
                         h.Ctl(Of CheckBox)("CheckBox9").Checked = True
                         h.Ctl(Of TextBox)("TextBox5").Text = "cache2"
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
        Dim text As String = File.ReadAllText(Path.Combine(dir, "pic_art.ini"))
        For Each key As String In New Form1().get_ini_keys()
            Dim part() As String = key.Split("."c)
            Assert.Contains("[" & part(0) & "]", text)
            Assert.Contains(part(1) & "=", text)
        Next
        FormHost.Run(Sub(h)
                         Assert.Equal("/tmp/写真", h.Ctl(Of TextBox)("TextBox3").Text)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox2").Checked)
                         Assert.Equal(48D, h.Ctl(Of NumericUpDown)("NumericUpDown4").Value)
                         Assert.True(h.Ctl(Of CheckBox)("CheckBox9").Checked)
                         Assert.Equal("cache2", h.Ctl(Of TextBox)("TextBox5").Text)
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
    Public Sub Job11_MosaicIsBuiltFromThePaletteAndCarriesTheName()
        FormHost.Run(Sub(h)
                         h.BuildPalette(WritePhotos(h.Dir))
                         Dim source As String = Path.Combine(h.Dir, "source.png")
                         FormHost.WritePicture(source, Imaging.ImageFormat.Png, 40, 24, Color.Red, Color.Blue)
                         h.BuildMosaic(source)
                         Dim result As Bitmap = CType(FormHost.Field(h.Form, "bmp_result"), Bitmap)
                         Assert.Equal(New Size(40, 24), result.Size)
                         ' top left is a dark red photo's colour, top right a dark blue one's
                         Assert.True(result.GetPixel(2, 2).R > 90 AndAlso result.GetPixel(2, 2).B < 30, result.GetPixel(2, 2).ToString())
                         Assert.True(result.GetPixel(37, 2).B > 90 AndAlso result.GetPixel(37, 2).R < 30, result.GetPixel(37, 2).ToString())
                         ' the photos are dark: bright pixels are the program's name
                         Dim bright As Integer = 0
                         For y As Integer = 0 To result.Height - 1
                             For x As Integer = 0 To result.Width - 1
                                 Dim c As Color = result.GetPixel(x, y)
                                 If c.R > 200 AndAlso c.G > 200 AndAlso c.B > 200 Then bright += 1
                             Next
                         Next
                         Assert.True(bright > 20, "name pixels: " & bright)
                         Assert.True(h.Ctl(Of Button)("Button15").Enabled)
                     End Sub)
    End Sub

End Class
