' Lets the form build a per-photo cache on one background thread and start a result build on
' another. CheckBox11 and CheckBox10 serve as running flags shared by the UI and those threads,
' and clearing one from its button click asks the matching thread to stop. The cache worker
' reaches controls only through Me.Invoke, so each step runs on the UI thread while the worker
' waits. Other helpers map clicks on the result grid to indices, count colors in bitmaps, pick a
' random photo for a color from map_ht, and paint single thumbnail cells into a result bitmap.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "作成ボタンクリック"
    ''' <summary>
    ''' 作成実行
    ''' </summary>
    Public Sub create_pallet()
        ' Stays False unless the running-flag Invoke succeeds and returns False, so a failed
        ' Invoke never counts as a cancel.
        Dim cancel_flag As Boolean = False
        ' slide_fname is checked for Nothing and empty in Button2_Click before this thread starts,
        ' and Button5 stays disabled so the list is not cleared mid-run.
        For i As Integer = 0 To slide_fname.GetUpperBound(0)
            Try
                ' Invoke blocks this worker until the UI thread has run the delegate, and any
                ' exception is swallowed so progress display errors do not end the loop.
                Me.Invoke(DispPosMarshaler, New Object() {i, slide_fname.Length})
            Catch ex As Exception

            End Try

            Dim fname_src As String = slide_fname(i)
            Dim draw_flag As Boolean = False
            ' The cached path is taken only when CheckBox3 is unchecked and both cache files
            ' exist; with And rather than AndAlso, both exists checks run even when CheckBox3 is
            ' checked.
            If Not (CheckBox3.Checked) And exists_thumb_file(fname_src) And exists_color_file(fname_src) Then
                Try
                    ' Invoke returns Object, which is converted to Boolean here; if Invoke throws,
                    ' draw_flag keeps its False value and the loop ends at the check below.
                    draw_flag = Me.Invoke(DrawAndReadPicMarshaler, New Object() {fname_src, i, CheckBox5.Checked})
                Catch ex As Exception

                End Try
            Else
                Try
                    draw_flag = Me.Invoke(DrawAndCheckPicMarshaler, New Object() {fname_src, i})
                Catch ex As Exception

                End Try
            End If
            ' Adds a 10 ms pause per file, so 1000 files add about 10 seconds to the run.
            System.Threading.Thread.Sleep(10)

            ' A False draw result, including one caused by a failed Invoke, ends the whole run
            ' rather than skipping the file.
            If Not draw_flag Then
                Exit For
            End If

            Try
                ' A False answer from the running check becomes a cancel request; Button2_Click
                ' clears CheckBox11 to send it.
                cancel_flag = Not Me.Invoke(IsRunningCreatePalletMarshaler)
            Catch ex As Exception

            End Try


            If cancel_flag Then
                Exit For
            End If

        Next
        ' This restores Button2, clears CheckBox11 and re-enables Button15, Button5 and CheckBox7
        ' on every way out of the loop, including cancel and failure.
        Try
            Me.Invoke(EnablePalletButtonMarshaler)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Button2 toggles: while CheckBox11 is checked it requests a stop, otherwise it loads the file
    ''' list and starts create_pallet on a new thread.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        If CheckBox11.Checked Then
            CheckBox11.Checked = False
            ' The button stays disabled with the waiting text until the worker reaches its next
            ' check and the end-of-loop Invoke restores it.
            Button2.Text = "しばらくお待ちください"
            Button2.Enabled = False
        Else
            ' Expected to refill slide_fname; if it leaves the list Nothing or empty, nothing is
            ' cleared and no thread starts.
            Call create_read_file_info(False)

            If slide_fname Is Nothing OrElse slide_fname.Length = 0 Then
                Exit Sub
            End If
            ' pic_ht and the result are cleared before the worker starts so old color entries are
            ' not mixed with the new run.
            pic_ht.Clear()
            clear_result()
            Button2.Text = "パレット生成を中断"
            ' The flag is set before the thread starts, so the worker's first running check
            ' already sees True.
            CheckBox11.Checked = True
            ' Button15 is disabled so a result build cannot start while the cache is being
            ' written, and Button5 and CheckBox7 so the worker's slide_fname is not dropped.
            Button15.Enabled = False
            Button5.Enabled = False : CheckBox7.Enabled = False
            ' bmp_thumb_size is a field read later by the drawing helpers, so capturing it here
            ' fixes the cell size for the whole run even if NumericUpDown4 changes.
            bmp_thumb_size = System.Convert.ToInt32(NumericUpDown4.Value)
            thr_pallet = New Thread(New ThreadStart(AddressOf create_pallet))
            thr_pallet.Name = "create_pallet"
            thr_pallet.Start()
        End If

    End Sub

#End Region


#Region "画像のクリア"
    ''' <summary>
    ''' Drops the file list and clears pic_ht and the result; Button2_Click disables this button
    ''' while a cache run uses slide_fname.
    ''' </summary>
    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        slide_fname = Nothing
        pic_ht.Clear()
        clear_result()

    End Sub
#End Region

#Region "グレースケール画像のクリア"
    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        clear_original()
    End Sub

#End Region

#Region "PictureBox3の画像の保存"

    ''' <summary>
    ''' Returns True only when the dialog is confirmed and the file exists after saving; a Nothing
    ''' bitmap returns False without showing the dialog.
    ''' </summary>
    Private Function save_bitmap(ByVal bmp As Bitmap) As Boolean
        If Not bmp Is Nothing Then
            If Not SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return False
            End If
            Try
                Dim fname As String = System.IO.Path.GetFileNameWithoutExtension(SaveFileDialog1.FileName)
                Dim dname As String = System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName)
                ' The extension is always replaced with .bmp, so a chosen name "out\pic.png" is
                ' saved as "out\pic.bmp".
                Dim full_fname As String = System.IO.Path.Combine(dname, fname & ".bmp")

                bmp.Save(full_fname, System.Drawing.Imaging.ImageFormat.Bmp)
                If System.IO.File.Exists(full_fname) Then
                    Return True
                End If
            Catch ex As Exception
                MsgBox("保存に失敗しました。" & vbNewLine & _
                     "理由：" & ex.Message)
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Saves every element as name_index.bmp, such as pic_0.bmp and pic_1.bmp, stopping at the
    ''' first file that does not appear; an empty array leaves result False.
    ''' </summary>
    Private Function save_bitmap(ByVal bmp As Bitmap()) As Boolean
        Dim result As Boolean
        If Not bmp Is Nothing Then
            If Not SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return False
            End If
            Try
                Dim fname As String
                For i As Integer = 0 To bmp.GetUpperBound(0)
                    fname = System.IO.Path.GetFileNameWithoutExtension(SaveFileDialog1.FileName)
                    Dim dname As String = System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName)
                    Dim full_fname As String = System.IO.Path.Combine(dname, fname & "_" & i & ".bmp")
                    bmp(i).Save(full_fname, System.Drawing.Imaging.ImageFormat.Bmp)

                    If Not System.IO.File.Exists(full_fname) Then
                        result = False
                        Exit For
                    End If
                    result = True
                Next
            Catch ex As Exception
                ' Any exception, including a Nothing element, makes the whole save report False
                ' after the message.
                result = False
                MsgBox("保存に失敗しました。" & vbNewLine & _
                     "理由：" & ex.Message)
            End Try

        End If
        Return result
    End Function
    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        ' A PictureBox2 with no image gives Nothing here, so save_bitmap returns False without a
        ' dialog.
        save_bitmap(CType(PictureBox2.Image, Bitmap))
    End Sub

#End Region

#Region "絵画画像にマウスクリックした場合に呼ばれます"
    ''' <summary>
    ''' Converts a click position into a row-major cell index over RESULT_WIDTH by RESULT_HEIGHT, or
    ''' -1 when the point lies in a partial cell at the right or bottom edge.
    ''' </summary>
    Private Function xypos_idx(ByVal x0 As Integer, ByVal y0 As Integer) As Integer
        Dim x_idx As Integer
        Dim y_idx As Integer
        Dim idx As Integer
        ' Only whole cells count. With RESULT_WIDTH 400 and RESULT_W 30 there are 13 columns and
        ' max_w is 390, so a click at x 395 gives -1.
        Dim max_w As Integer = (RESULT_WIDTH \ RESULT_W) * RESULT_W
        Dim max_h As Integer = (RESULT_HEIGHT \ RESULT_H) * RESULT_H

        If x0 >= max_w Then
            Return -1
        End If
        If y0 >= max_h Then
            Return -1
        End If

        y_idx = y0 \ RESULT_H
        x_idx = x0 \ RESULT_W
        ' The index is row-major. With 13 columns and RESULT_H 30, a click at (65, 40) gives row
        ' 1, column 2, idx 15.
        idx = y_idx * (RESULT_WIDTH \ RESULT_W) + x_idx
        Return idx
    End Function

    Private Sub PictureBox2_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown
        Dim x0 As Integer = e.X
        Dim y0 As Integer = e.Y
        ' A negative grid index or a negative slide index from pos2idx ends the handler without
        ' changing anything.
        Dim i As Integer = xypos_idx(x0, y0)

        If (i < 0) Then
            Exit Sub
        End If
        Dim idx As Integer = pos2idx(i)
        If (idx < 0) Then
            Exit Sub
        End If
        Label3.Text = String.Format("x:{0},y:{1},idx:{2}", x0, y0, idx)

        ' The slide index must fall inside slide_fname before anything is shown.
        If Not slide_fname Is Nothing AndAlso (0 <= idx And idx <= slide_fname.GetUpperBound(0)) Then

            Dim disp_flag As Boolean = False
            If disp_flag Then
                disp_pos(idx, slide_fname.Length)
                Dim fname_src As String = slide_fname(idx)
                Dim draw_flag As Boolean
                If Not (CheckBox3.Checked) And exists_thumb_file(fname_src) And exists_color_file(fname_src) Then
                    draw_flag = draw_and_read_pic(fname_src, i, True)
                Else
                    draw_flag = draw_and_check_pic(fname_src, i)
                End If
                TrackBar1.Value = i

            Else
                ' TrackBar1 receives the grid position i, not the slide index idx.
                TrackBar1.Value = i
            End If
        End If
    End Sub
#End Region


#Region "NumericUpDownの値が読み替えられた時のイベント"

    ''' <summary>
    ''' Both spinners share this handler and always reread both, so RESULT_W comes from
    ''' NumericUpDown2 and RESULT_H from NumericUpDown1 whichever one changed.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(sender As Object, e As System.EventArgs) Handles NumericUpDown1.ValueChanged, NumericUpDown2.ValueChanged
        RESULT_W = System.Convert.ToInt32(NumericUpDown2.Value)
        RESULT_H = System.Convert.ToInt32(NumericUpDown1.Value)
        enable_save()
    End Sub

    Private Sub NumericUpDown3_ValueChanged(sender As System.Object, e As System.EventArgs) Handles NumericUpDown3.ValueChanged
        ' One spinner drives both detail values, so X_DETAIL and Y_DETAIL are always equal.
        X_DETAIL = System.Convert.ToInt32(NumericUpDown3.Value)
        Y_DETAIL = System.Convert.ToInt32(NumericUpDown3.Value)
        enable_save()
    End Sub

#End Region

#Region "参照ボタン"
    Private Sub Button14_Click(sender As System.Object, e As System.EventArgs) Handles Button14.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog()
        ofd.Filter = _
            "JPEG (*.JPG)|*.jpg|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 preselects the all-files entry rather than JPEG.
        ofd.FilterIndex = 2
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox4.Text = ofd.FileName
        End If
    End Sub

#End Region

#Region "グレースケールに変換"
    ''' <summary>
    ''' Converts the bitmap in place with one GetPixel and one SetPixel per pixel, so a 1000 x 1000
    ''' image takes a million calls of each.
    ''' </summary>
    Private Sub change_gray(ByVal bmp As Bitmap)
        If bmp Is Nothing Then
            Exit Sub
        End If
        For y As Integer = 0 To bmp.Height - 1
            For x As Integer = 0 To bmp.Width - 1
                bmp.SetPixel(x, y, rgb2gray(bmp.GetPixel(x, y)))
            Next
        Next

    End Sub

    Private Function is_gray_mode() As Boolean
        Return CheckBox8.Checked
    End Function

    Private Function is_fast_mode() As Boolean
        Return CheckBox13.Checked
    End Function
#End Region

#Region "元になる写真にはどんな色があるのかをしらべる"
    ''' <summary>
    ''' Loads the photo named in TextBox4 into src_bmp, disposing the previous one first, and
    ''' converts it to gray when CheckBox8 is checked.
    ''' </summary>
    Private Sub Button13_Click(sender As System.Object, e As System.EventArgs) Handles Button13.Click
        Dim fname As String = TextBox4.Text
        If Not File.Exists(fname) Then
            Exit Sub
        End If
        If Not src_bmp Is Nothing Then
            src_bmp.Dispose()
            src_bmp = Nothing
        End If
        src_bmp = read_bitmap(fname)

        If is_gray_mode() Then
            change_gray(src_bmp)
        End If

        If Not PictureBox5.Image Is Nothing Then
            PictureBox5.Image.Dispose()
        End If
        ' PictureBox5 gets its own copy, so disposing its image does not dispose src_bmp.
        PictureBox5.Image = New Bitmap(src_bmp)
        PictureBox5.Refresh()


    End Sub
    ''' <summary>
    ''' Clears ht and refills it with Color to pixel count, returning the number of distinct colors;
    ''' a 2 x 2 image with three red pixels and one blue pixel gives red 3, blue 1 and returns 2.
    ''' </summary>
    Private Function get_color_info(ByVal bmp As Bitmap, ByRef ht As Hashtable) As Integer
        Dim w As Integer = bmp.Width
        Dim h As Integer = bmp.Height
        Dim color_count As Integer = 0
        ht.Clear()
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                Dim col As Color = bmp.GetPixel(x, y)
                If Not ht.ContainsKey(col) Then
                    color_count += 1
                    ht(col) = 1
                Else
                    ht(col) = 1 + CType(ht(col), Integer)
                End If
            Next
        Next
        Return color_count
    End Function

    ''' <summary>
    ''' One table is shared across all bitmaps, so a color found in two bitmaps counts once; Nothing
    ''' or an empty array returns 0.
    ''' </summary>
    Private Function get_color_sum(ByVal bmp_arr As Bitmap()) As Integer
        If bmp_arr Is Nothing Then
            Return 0
        End If
        If bmp_arr.Length < 1 Then
            Return 0
        End If
        Dim color_count As Integer = 0
        Dim ht As Hashtable = New Hashtable
        For i As Integer = 0 To bmp_arr.GetUpperBound(0)
            Dim bmp As Bitmap = bmp_arr(i)
            Dim w As Integer = bmp.Width
            Dim h As Integer = bmp.Height


            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim col As Color = bmp.GetPixel(x, y)
                    If Not ht.ContainsKey(col) Then
                        ht(col) = True
                        color_count += 1
                    End If
                Next
            Next
        Next


        Return color_count
    End Function

    ''' <summary>
    ''' Same distinct count for one bitmap, returning 0 for Nothing.
    ''' </summary>
    Private Function get_color_sum(ByVal bmp As Bitmap) As Integer
        If bmp Is Nothing Then
            Return 0
        End If
        Dim w As Integer = bmp.Width
        Dim h As Integer = bmp.Height
        Dim color_count As Integer = 0
        Dim ht As Hashtable = New Hashtable


        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                Dim col As Color = bmp.GetPixel(x, y)
                If Not ht.ContainsKey(col) Then
                    ht(col) = True
                    color_count += 1
                End If
            Next
        Next

        Return color_count
    End Function

    Private Sub Button16_Click(sender As System.Object, e As System.EventArgs) Handles Button16.Click
        If PictureBox5.Image Is Nothing Then
            Exit Sub
        End If
        Dim color_count As Integer = 0
        ' art_ht is cleared and refilled with the painting's color counts as a side effect of this
        ' count.
        color_count = get_color_info(CType(PictureBox5.Image, Bitmap), art_ht)
        MessageBox.Show(String.Format("{0}x{1},{2}色あります", PictureBox5.Image.Width, PictureBox5.Image.Height, color_count), "絵画")

    End Sub
#End Region

#Region "指定した色の使われているファイルの一覧を表示する注"
    ''' <summary>
    ''' pic_ht maps a Color to an inner table of sequence number to slide index, shown one
    ''' "seq:filename" per line; an unknown color shows nothing.
    ''' </summary>
    Private Sub disp_pic_color_file(ByVal pic_color As Color)

        If pic_ht.ContainsKey(pic_color) Then
            Dim ht As Hashtable = DirectCast(pic_ht(pic_color), Hashtable)
            Dim text As String = ""
            For Each key As Object In ht.Keys
                Dim seq As Integer = CType(key, Integer)
                Dim idx As Integer = CType(ht(key), Integer)

                If text <> "" Then
                    text &= vbNewLine
                End If


                text &= String.Format("{0}:{1}", seq, slide_fname(idx))
            Next
            disp_text(text)
        Else

        End If

    End Sub

    ''' <summary>
    ''' map_ht is read as Color to a table of 0-based choices, each a table of 0-based slide
    ''' indices; any missing key at either level gives an empty string.
    ''' </summary>
    Function get_pic_color_file(ByVal art_color As Color) As String


        If Not map_ht.ContainsKey(art_color) Then
            Return ""
        End If


        Dim color_ht As Hashtable = DirectCast(map_ht(art_color), Hashtable)
        Dim rgb_count As Integer = color_ht.Count
        Dim n As Integer
        Dim rnd As Random = New Random()
        If rgb_count > 1 Then
            ' Random.Next excludes its upper bound, so with 3 entries n is 0, 1 or 2. The result of
            ' Next is then used as a key, so the inner tables are expected to be keyed 0, 1, 2 and
            ' so on.
            n = rnd.Next(0, rgb_count)
        Else
            n = 0
        End If
        If Not color_ht.ContainsKey(n) Then
            Return ""
        End If
        Dim ht As Hashtable = DirectCast(color_ht(n), Hashtable)


        Dim f_count As Integer = ht.Count

        ' The second level is picked the same way, so every file listed under the chosen entry is
        ' equally likely.
        If f_count > 1 Then
            n = rnd.Next(0, f_count)
        Else
            n = 0
        End If

        If Not ht.ContainsKey(n) Then
            Return ""
        End If
        Dim idx As Integer = CType(ht(n), Integer)
        Dim fname As String = slide_fname(idx)
        Return fname

    End Function

    ''' <summary>
    ''' Paints one bmp_thumb_size square cell at grid position (x0, y0) of dis_bmp, centering the
    ''' thumbnail and filling the margin with pic_color; returns False only when the photo file is
    ''' missing.
    ''' </summary>
    Private Function draw_pic_thumb(ByVal pic_color As Color, _
                                     ByVal dis_bmp As Bitmap, _
                                     ByVal x0 As Integer, ByVal y0 As Integer, _
                                     ByVal fname As String) As Boolean

        If Not IO.File.Exists(fname) Then
            Return False
        End If

        Dim thumb_fname As String = get_thumb_fname(fname, bmp_thumb_size)
        Dim disp_bmp As Bitmap
        Dim use_flag As Boolean = CheckBox4.Checked
        Dim ww As Integer = bmp_thumb_size
        Dim hh As Integer = bmp_thumb_size

        Dim bmp_w As Integer = bmp_thumb_size
        Dim bmp_h As Integer = bmp_thumb_size


        ' The cached thumbnail is used only when CheckBox4 is checked and the file exists.
        ' Otherwise the thumbnail is rebuilt from the photo, with CheckBox9 keeping the aspect ratio.
        If use_flag And IO.File.Exists(thumb_fname) Then
            disp_bmp = read_bitmap(thumb_fname)
        Else
            Dim bmp2 As Bitmap = read_bitmap(fname)
            disp_bmp = DirectCast(get_thumbnail_image(bmp2, bmp_thumb_size, CheckBox9.Checked), Bitmap)
            bmp2.Dispose() : bmp2 = Nothing
        End If

        bmp_w = disp_bmp.Width
        bmp_h = disp_bmp.Height

        If is_fast_mode() And Not is_gray_mode() Then

            ' The fast path needs fast mode without gray mode, and it fills the whole cell before
            ' drawing the thumbnail over it.
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(dis_bmp)
            Dim brush As SolidBrush = New SolidBrush(pic_color)

            g.FillRectangle(brush, x0 * ww, y0 * hh, ww, hh)

            ' Centers a smaller thumbnail in the cell: with a cell of 64 and a thumbnail of 64 x
            ' 48, ox is 0 and oy is 8, leaving 8-pixel bands of pic_color above and below.
            Dim ox As Integer = Int((ww - bmp_w) / 2)
            Dim oy As Integer = Int((hh - bmp_h) / 2)

            g.DrawImage(disp_bmp, x0 * ww + ox, y0 * hh + oy, bmp_w, bmp_h)
            brush.Dispose()
            g.Dispose()
        Else
            Dim ox As Integer = Int((ww - bmp_w) / 2)
            Dim oy As Integer = Int((hh - bmp_h) / 2)
            ' The per-pixel path skips pixels past dis_bmp's edges and applies the gray conversion
            ' to thumbnail and margin pixels alike.
            For y As Integer = 0 To hh - 1
                Dim yy As Integer = y0 * hh + y
                For x As Integer = 0 To ww - 1
                    Dim xx As Integer = x0 * ww + x

                    Dim col As Color
                    If ox <= x And x - ox < disp_bmp.Width And _
                       oy <= y And y - oy < disp_bmp.Height Then
                        col = disp_bmp.GetPixel(x - ox, y - oy)
                    Else
                        col = pic_color
                    End If
                    If xx < dis_bmp.Width And yy < dis_bmp.Height Then
                        Try

                            If is_gray_mode() Then
                                col = rgb2gray(col)
                            End If
                            dis_bmp.SetPixel(xx, yy, col)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Next

        End If

        ' Only the thumbnail loaded here is disposed; dis_bmp belongs to the caller.
        disp_bmp.Dispose()
        disp_bmp = Nothing
        Return True
    End Function


    ''' <summary>
    ''' Fills one cell with c, using Graphics in fast color mode and otherwise SetPixel, where
    ''' pixels outside dis_bmp throw and are skipped by the empty Catch.
    ''' </summary>
    Private Function draw_pic_background(ByVal c As Color, _
                                 ByVal dis_bmp As Bitmap, _
                                 ByVal x0 As Integer, ByVal y0 As Integer) As Boolean

        If is_fast_mode() And Not is_gray_mode() Then
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(dis_bmp)
            Dim brush As SolidBrush = New SolidBrush(c)

            g.FillRectangle(brush, x0 * bmp_thumb_size, y0 * bmp_thumb_size, bmp_thumb_size, bmp_thumb_size)
            brush.Dispose()
            g.Dispose()
        Else
            For y As Integer = 0 To bmp_thumb_size - 1
                Dim yy As Integer = y0 * bmp_thumb_size + y
                For x As Integer = 0 To bmp_thumb_size - 1
                    Dim xx As Integer = x0 * bmp_thumb_size + x
                    Try
                        If is_gray_mode() Then
                            c = rgb2gray(c)
                        End If
                        dis_bmp.SetPixel(xx, yy, c)
                    Catch ex As Exception

                    End Try
                Next
            Next

        End If
        Return True
    End Function

#End Region

#Region "実行中かどうか"

    ''' <summary>
    ''' The two checkboxes double as running flags for the cache and result threads, read here and
    ''' cleared by their buttons to ask for a stop.
    ''' </summary>
    Public Function Is_Running_Create_Pallet() As Boolean
        Return CheckBox11.Checked
    End Function
    Public Function Is_Running_Create_Result() As Boolean
        Return CheckBox10.Checked
    End Function


#End Region

    Public Sub Enable_Pallet_Button()
        Button2.Text = "フォルダ内の写真ファイルから近似色/サムネイルキャッシュを生成"
        Button2.Enabled = True
        CheckBox11.Checked = False
        Button15.Enabled = True
        Button5.Enabled = True : CheckBox7.Enabled = True
    End Sub

    ''' <summary>
    ''' Undoes disable_button, clears the result running flag and turns Button15 back into the start
    ''' button.
    ''' </summary>
    Public Sub Enable_Create_Button()
        Button1.Enabled = True
        Button2.Enabled = True
        Button15.Text = "写真で絵画を生成"

        Button15.ForeColor = Color.White
        Button15.Enabled = True
        CheckBox10.Checked = False
        Button16.Enabled = True
        Button22.Enabled = True
        Button28.Enabled = True
        Button11.Enabled = True
        Button27.Enabled = True
        Button17.Enabled = True
        Button13.Enabled = True
        Button18.Enabled = True
        Button19.Enabled = True
        Button20.Enabled = True
        Button24.Enabled = True
        Button23.Enabled = True
        CheckBox12.Enabled = True
        If CheckBox12.Enabled Then
            NumericUpDown9.Enabled = True
            NumericUpDown10.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Disables every other action during a result build but leaves Button15 enabled, relabeled in
    ''' red, so it can send the stop request.
    ''' </summary>
    Public Sub disable_button()
        Button1.Enabled = False
        Button2.Enabled = False
        Button15.Text = "作成を中止する"
        Button15.ForeColor = Color.Red
        Button15.Enabled = True
        Button16.Enabled = False
        Button22.Enabled = False
        Button28.Enabled = False
        Button11.Enabled = False
        Button27.Enabled = False
        Button17.Enabled = False
        Button13.Enabled = False
        Button18.Enabled = False
        Button19.Enabled = False
        Button20.Enabled = False
        Button24.Enabled = False
        Button23.Enabled = False
        CheckBox12.Enabled = False
        NumericUpDown9.Enabled = False
        NumericUpDown10.Enabled = False
    End Sub

    ''' <summary>
    ''' Button15 toggles: while CheckBox10 is checked it clears the flag to ask create_result to
    ''' stop and stays disabled until re-enabled.
    ''' </summary>
    Private Sub Button15_Click(sender As System.Object, e As System.EventArgs) Handles Button15.Click
        If CheckBox10.Checked Then
            CheckBox10.Checked = False
            Button15.Text = "しばらくお待ちください"
            Button15.Enabled = False
            Exit Sub
        End If
        ' A result build needs a loaded source photo, a file list and the color table; without any
        ' of them the click does nothing.
        If src_bmp Is Nothing Then
            Exit Sub
        End If
        If slide_fname Is Nothing Then
            Exit Sub
        End If
        If pic_ht Is Nothing Then
            Exit Sub
        End If

        Dim bmp_w As Integer = src_bmp.Width
        Dim bmp_h As Integer = src_bmp.Height
        create_thumb_flag = CheckBox1.Checked

        If Not bmp_result Is Nothing Then
            bmp_result.Dispose()
            bmp_result = Nothing
        End If
        Try
            ' Allocation failure, for example from a very large source, is reported with the
            ' requested size and stops the start.
            bmp_result = New Bitmap(bmp_w, bmp_h)
        Catch ex As Exception
            MessageBox.Show("(" & bmp_w & "," & bmp_h & ")" & ex.Message)
            Exit Sub
        End Try
        If Not PictureBox3.Image Is Nothing Then
            PictureBox3.Image.Dispose()
            PictureBox3.Image = Nothing
        End If
        bmp_array_flag = CheckBox12.Checked
        bmp_thumb_size = System.Convert.ToInt32(NumericUpDown4.Value)
        bmp_array_bgcolor = get_result_bgcolor()
        ' The full thumbnail image is the source size times the cell size, so a 200 x 150 source
        ' with size 32 needs 6400 x 4800 pixels.
        Dim bmp_thumb_w As Integer = bmp_w * bmp_thumb_size
        Dim bmp_thumb_h As Integer = bmp_h * bmp_thumb_size

        If bmp_array_flag Then
            bmp_array_picture_x = System.Convert.ToInt32(NumericUpDown10.Value)
            bmp_array_picture_y = System.Convert.ToInt32(NumericUpDown9.Value)
            bmp_array_width = bmp_thumb_size * bmp_array_picture_x
            bmp_array_height = bmp_thumb_size * bmp_array_picture_y

            ' Sheet counts round up: with 6400 pixels across and 50 pictures of size 32 per sheet,
            ' each sheet is 1600 wide and sheet_x is 4; 4800 down with 40 per sheet gives 1280 and
            ' ceil(3.75) is 4.
            bmp_array_sheet_x = CInt(Math.Ceiling(bmp_thumb_w / bmp_array_width))
            bmp_array_sheet_y = CInt(Math.Ceiling(bmp_thumb_h / bmp_array_height))
        End If


        If create_thumb_flag Then
            If Not bmp_thumb_result Is Nothing Then
                bmp_thumb_result.Dispose()
                bmp_thumb_result = Nothing
            End If
            If bmp_array_flag Then
                Try
                    ' In sheet mode only one sheet-sized bitmap is allocated, and the user must
                    ' confirm the size and sheet counts before continuing.
                    bmp_thumb_result = New Bitmap(bmp_array_width, bmp_array_height)

                    Dim msg As String = ""
                    msg &= "1枚あたり" & bmp_array_width & " x " & bmp_array_height & "ピクセルの画像を確保できました" & vbNewLine
                    msg &= "(画像枚数 横" & bmp_array_sheet_x & "枚×縦" & bmp_array_sheet_y & "枚)" & vbNewLine
                    msg &= "写真で絵画を生成しますか？"

                    If Not MessageBox.Show(msg, ApplicationName, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        bmp_thumb_result.Dispose()
                        bmp_thumb_result = Nothing
                        Exit Sub
                    End If

                Catch ex As Exception
                    MessageBox.Show("1枚あたり" & bmp_array_width & " x " & bmp_array_height & "ピクセルの画像は生成できません", ApplicationName)
                    Exit Sub
                End Try
                If Not SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                ' The sheets go into the folder chosen in the dialog, as save_bitmap's do.
                bmp_array_fname = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName), System.IO.Path.GetFileNameWithoutExtension(SaveFileDialog1.FileName))
            Else
                Try
                    bmp_thumb_result = New Bitmap(bmp_thumb_w, bmp_thumb_h)
                Catch ex As Exception
                    MessageBox.Show(bmp_thumb_w & " x " & bmp_thumb_h & "ピクセルの画像は生成できません", ApplicationName)
                    Exit Sub
                End Try
            End If

        End If
        ' Controls are disabled and the running flag is set before the thread starts, so
        ' create_result sees itself as running from its first check.
        disable_button()
        CheckBox10.Checked = True
        thr_result = New Thread(New ThreadStart(AddressOf create_result))
        thr_result.Name = "create_result"
        thr_result.Start()
    End Sub

End Class
