Imports System.IO

Public Class JobTests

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

End Class
