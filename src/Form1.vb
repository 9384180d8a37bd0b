' Builds a color grid from a folder of JPEG photos and keeps the form's settings in an ini-style
' table. A scan fills slide_fname and slide_pos, and a scan must happen before the browse buttons
' or slider do anything. Each browse step shows one photo and gets its average color, either read
' from a ".rgb" cache file or computed and then cached along with a PNG thumbnail. That color is
' painted into the grid cell for the photo's position on PictureBox2, and pic_ht records which
' file indexes gave that color. Browsing shares state through slide_fname, slide_pos,
' pallet_pos_old, pallet_color_old and pic_ht, and settings pass through ApplicationIniValue.
Imports System.IO
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label51 As System.Windows.Forms.Label

    '結果を表示
    Public Sub Set_bmp_result(ByVal msg As String)

        ' The message is always shown, but PictureBox3 is repainted only once the result bitmap
        ' exists.
        disp_message(msg)
        If (bmp_result IsNot Nothing) Then

            Me.PictureBox3.Refresh()

        End If

    End Sub

    Public Sub write_thumb_result(ByVal msg As String)

        ' This appends without a line break, unlike disp_text, so callers must supply their own
        ' separators.
        Me.TextBox2.Text &= msg
        Me.TextBox2.Refresh()

    End Sub

    Public Sub disp_message(ByVal msg As String)
        Me.Label1.Text = msg
        Me.Label1.Refresh()

    End Sub


    ''' <summary>
    ''' With count_only it only reports how many JPEGs match. Otherwise it rebuilds the browse list,
    ''' the position map and the slider range that the browse handler and pos2idx depend on.
    ''' </summary>
    Private Sub create_read_file_info(Optional ByVal count_only As Boolean = False)

        Dim folder_path As String = Me.TextBox3.Text
        If (Not System.IO.Directory.Exists(folder_path)) Then
            disp_text("ファイルがありません")
            Return
        End If

        ' The grid capacity is whole columns times whole rows. For example, a 800x600 result with
        ' 20x20 cells gives 40*30 = 1200 cells.
        Dim img_count = (RESULT_WIDTH \ RESULT_W) * (RESULT_HEIGHT \ RESULT_H)
        If count_only Then

            '枚数を表示 必要枚数以上あれば問題なし
            Me.Label1.Text = "ファイル数確認中"
            Me.Label1.Refresh()
            Dim fname_a() As String
            ' CheckBox2 decides whether subfolders are searched, matching the "pic.subdir.bool"
            ' setting.
            fname_a = get_fname_from_path(folder_path, "*.jpg", Me.CheckBox2.Checked)
            Me.Label1.Text = CStr(fname_a.Length)
            Me.Label1.Refresh()
            Return

        End If

        ' Clearing the previous cell stops draw_result from repainting a cell that belongs to the
        ' last scan.
        pallet_pos_old = -1

        ' The slider stays disabled while the list is rebuilt and is re-enabled only on success,
        ' so an empty folder leaves it disabled.
        Me.TrackBar1.Enabled = False
        slide_fname = get_fname_from_path(folder_path, "*.jpg", Me.CheckBox2.Checked)

        If (slide_fname Is Nothing OrElse slide_fname.Length = 0) Then
            'ファイルがねぇ
            Return
        End If
        If (slide_fname.Length > img_count) Then

            ' Files beyond the grid capacity are dropped. With 1500 files and 1200 cells, only the
            ' first 1200 are kept.
            ReDim Preserve slide_fname(img_count - 1)

        End If

        ' slide_pos maps slider position to file index. Here it starts as identity, so position 7
        ' means file 7.
        ReDim slide_pos(slide_fname.GetUpperBound(0))
        Dim idx As Integer

        For idx = 0 To slide_fname.GetUpperBound(0)
            slide_pos(idx) = idx
        Next

        Me.TrackBar1.Minimum = 0
        Me.TrackBar1.Maximum = slide_fname.GetUpperBound(0)
        ' This aims for about 100 ticks. For example, 250 files gives 2.5, which CInt rounds to 2.
        Me.TrackBar1.TickFrequency = CInt(CDbl(slide_fname.Length) / 100)
        Me.TrackBar1.Enabled = True


        Me.Label1.Text = CStr(slide_fname.Length)
        Me.Label1.Refresh()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        create_read_file_info(True)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.TextBox2.Clear()
    End Sub

    ''' <summary>
    ''' Averages a sampled subset of pixels. Every X_DETAIL-th pixel is taken along every
    ''' Y_DETAIL-th row, each row's samples are averaged, then the row averages are averaged. A null
    ''' bitmap yields black.
    ''' </summary>
    Public Function get_pic_color(ByVal bmp As System.Drawing.Bitmap) As System.Drawing.Color

        get_pic_color = System.Drawing.Color.Black
        If (bmp Is Nothing) Then Return get_pic_color

        Dim h, w As Integer
        Dim local_r, local_g, local_b As Integer

        w = bmp.Width
        h = bmp.Height
        local_r = 0
        local_g = 0
        local_b = 0

        Dim detail_w As Integer = X_DETAIL
        Dim detail_h As Integer = Y_DETAIL

        Dim detail_rows As Integer

        detail_rows = 0

        ' Example: a 4x4 bitmap with both steps 2 samples rows 0 and 2, and columns 0 and 2 in
        ' each, so four pixels in total.
        For section_h = 0 To h - 1 Step detail_h

            Dim sum_r, sum_g, sum_b As Integer
            Dim sum_rows As Integer

            sum_r = 0
            sum_g = 0
            sum_b = 0
            sum_rows = 0

            For section_w = 0 To w - 1 Step detail_w

                Dim c As System.Drawing.Color

                c = bmp.GetPixel(section_w, section_h)

                sum_r += c.R
                sum_g += c.G
                sum_b += c.B
                sum_rows += 1

            Next

            ' Each row's mean is added as a Double and CInt rounds the running total, so small
            ' rounding can build up over many rows.
            local_r = CInt(local_r + sum_r / sum_rows)
            local_g = CInt(local_g + sum_g / sum_rows)
            local_b = CInt(local_b + sum_b / sum_rows)
            detail_rows += 1

        Next

        local_r = CInt(local_r / detail_rows)
        local_g = CInt(local_g / detail_rows)
        local_b = CInt(local_b / detail_rows)

        ' The result is always fully opaque, so colors compare equal as pic_ht keys regardless of
        ' source alpha.
        Return System.Drawing.Color.FromArgb(255, local_r, local_g, local_b)

    End Function

    ''' <summary>
    ''' These keys are the full set the ini reader is asked for. load_profile and
    ''' save_profile2InitValue read and write the same names, so a new setting must be added in all
    ''' three places.
    ''' </summary>
    Public Function get_ini_keys() As String()

        Return New String() {"pic.path.str", _
                             "pic.subdir.bool", _
                             "thumb.size.int", _
                             "thumb.aspect.bool", _
                            "pallet.cachedir.str", _
                             "pallet.overwrite.bool", _
                             "pallet.gray.bool", _
                             "pallet.disppic.bool", _
                             "pallet.thumbcolor.bool", _
                             "pallet.checkwidth.int", _
                            "pallet.height.int", _
                            "pallet.width.int", _
                            "art.fname.str", _
                            "art.pic.bool", _
                            "art.cache.bool", _
                            "art.thumbsize.int", _
                            "art.colormargin.int", _
                            "art.height.int", _
                            "art.width.int", _
                            "art.divflag.bool", _
                            "art.imagemax.int", _
                            "art.bgcolor.int"}

    End Function
    ''' <summary>
    ''' ht is ByRef, so a caller passing Nothing gets back the newly created table filled by the
    ''' library reader.
    ''' </summary>
    Public Function read_ini_file(ByRef ht As Hashtable) As Boolean

        Dim opt_file As String
        Dim ini_keys() As String

        opt_file = System.IO.Path.Combine(ApplicationPath, ApplicationIniFileName)
        ini_keys = get_ini_keys()

        If (ht Is Nothing) Then ht = New Hashtable

        Return lib_common.read_ini_file(opt_file, ini_keys, ht)

    End Function

    ''' <summary>
    ''' Clamps size into the control's range so assigning it to Value cannot go out of range. For
    ''' example, 9000 with maximum 8000 becomes 8000.
    ''' </summary>
    Public Function adjust_art_size(ByVal nud As NumericUpDown, ByVal size As Integer) As Integer

        If (size > nud.Maximum) Then
            size = CInt(nud.Maximum)
        End If

        If (size < nud.Minimum) Then
            size = CInt(nud.Minimum)
        End If

        Return size

    End Function

    ''' <summary>
    ''' Copies the shared settings table into the controls. A missing key converts to 0 or False,
    ''' and only art.height and art.width are clamped before assignment.
    ''' </summary>
    Public Function load_profile() As Boolean

        Dim ht As Hashtable = ApplicationIniValue

        '大きなサイズの設定を読み込む
        Dim tmp_size As Integer = CInt(ht.Item("art.imagemax.int"))
        ' The lower bound is exclusive: a stored value equal to the minimum is rejected and the
        ' control's current value is kept instead.
        If (tmp_size > NumericUpDown7.Minimum And tmp_size <= NumericUpDown7.Maximum) Then
            OUTPUT_IMAGE_MAX = tmp_size
        Else
            OUTPUT_IMAGE_MAX = CInt(NumericUpDown7.Value)
        End If

        'そして設定を表示
        NumericUpDown7.Value = OUTPUT_IMAGE_MAX

        Me.TextBox3.Text = CStr(ht.Item("pic.path.str"))
        Me.CheckBox2.Checked = CBool(ht.Item("pic.subdir.bool"))
        Me.NumericUpDown4.Value = CInt(ht.Item("thumb.size.int"))
        Me.CheckBox9.Checked = CBool(ht.Item("thumb.aspect.bool"))
        Me.TextBox5.Text = CStr(ht.Item("pallet.cachedir.str"))
        Me.CheckBox3.Checked = CBool(ht.Item("pallet.overwrite.bool"))
        Me.CheckBox8.Checked = CBool(ht.Item("pallet.gray.bool"))
        Me.CheckBox5.Checked = CBool(ht.Item("pallet.disppic.bool"))
        Me.CheckBox7.Checked = CBool(ht.Item("pallet.thumbcolor.bool"))
        Me.NumericUpDown3.Value = CInt(ht.Item("pallet.checkwidth.int"))
        Me.NumericUpDown1.Value = CInt(ht.Item("pallet.height.int"))
        Me.NumericUpDown2.Value = CInt(ht.Item("pallet.width.int"))
        Me.TextBox4.Text = CStr(ht.Item("art.fname.str"))
        Me.CheckBox1.Checked = CBool(ht.Item("art.pic.bool"))
        Me.CheckBox4.Checked = CBool(ht.Item("art.cache.bool"))
        Me.NumericUpDown5.Value = CInt(ht.Item("art.thumbsize.int"))
        Me.NumericUpDown6.Value = CInt(ht.Item("art.colormargin.int"))
        Me.NumericUpDown9.Value = adjust_art_size(Me.NumericUpDown9, CInt(ht.Item("art.height.int")))
        Me.NumericUpDown10.Value = adjust_art_size(Me.NumericUpDown10, CInt(ht.Item("art.width.int")))
        Me.CheckBox12.Checked = CBool(ht.Item("art.divflag.bool"))
        ' The background choice goes through set_result_bgno, so any stored number other than 1 or
        ' 2 falls back to 2.
        set_result_bgno(CInt(ht.Item("art.bgcolor.int")))

        Return True

    End Function


    ''' <summary>
    ''' White when RadioButton1 is checked, black in every other case. This matches bg number 1 and
    ''' 2 from get_result_bgno.
    ''' </summary>
    Public Function get_result_bgcolor() As System.Drawing.Color

        Dim ret As Color = Color.Black

        If (RadioButton1.Checked) Then
            ret = Color.White
        End If

        Return ret

    End Function

    Public Function get_result_bgno() As Integer

        ' 2 (black) is the default whenever RadioButton1 is not checked.
        Dim ret As Integer = 2

        If (RadioButton1.Checked) Then
            ret = 1
        End If

        Return ret

    End Function

    Public Function set_result_bgno(ByVal no As Integer) As Integer

        ' Any value other than 1 or 2 is coerced to 2. For example, 5 selects RadioButton2 and
        ' returns 2, and the caller can read back which value took effect.
        Select Case no
            Case 1
                RadioButton1.Checked = True
            Case 2
                RadioButton2.Checked = True
            Case Else
                no = 2
                RadioButton2.Checked = True
        End Select

        Return no

    End Function

    ''' <summary>
    ''' Writes the controls into the shared table under the get_ini_keys names. NumericUpDown values
    ''' are stored as Decimal and are converted back with CInt on load.
    ''' </summary>
    Public Sub save_profile2InitValue()

        Dim ht As Hashtable = ApplicationIniValue

        ht.Item("pic.path.str") = Me.TextBox3.Text
        ht.Item("pic.subdir.bool") = Me.CheckBox2.Checked
        ht.Item("thumb.size.int") = Me.NumericUpDown4.Value
        ht.Item("thumb.aspect.bool") = Me.CheckBox9.Checked
        ht.Item("pallet.cachedir.str") = Me.TextBox5.Text
        ht.Item("pallet.overwrite.bool") = Me.CheckBox3.Checked
        ht.Item("pallet.gray.bool") = Me.CheckBox8.Checked
        ht.Item("pallet.disppic.bool") = Me.CheckBox5.Checked
        ht.Item("pallet.thumbcolor.bool") = Me.CheckBox7.Checked
        ht.Item("pallet.checkwidth.int") = Me.NumericUpDown3.Value
        ht.Item("pallet.height.int") = Me.NumericUpDown1.Value
        ht.Item("pallet.width.int") = Me.NumericUpDown2.Value
        ht.Item("art.fname.str") = Me.TextBox4.Text
        ht.Item("art.pic.bool") = Me.CheckBox1.Checked
        ht.Item("art.cache.bool") = Me.CheckBox4.Checked
        ht.Item("art.thumbsize.int") = Me.NumericUpDown5.Value
        ht.Item("art.colormargin.int") = Me.NumericUpDown6.Value
        ht.Item("art.height.int") = Me.NumericUpDown9.Value
        ht.Item("art.width.int") = Me.NumericUpDown10.Value
        ht.Item("art.divflag.bool") = Me.CheckBox12.Checked

        ht.Item("art.imagemax.int") = NumericUpDown7.Value
        ht.Item("art.bgcolor.int") = get_result_bgno()

        ApplicationIniValue = ht

    End Sub

    ''' <summary>
    ''' The controls are copied into the table first, so the file always reflects the current form
    ''' state. The result comes from write_ini_file.
    ''' </summary>
    Public Function save_profile() As Boolean

        save_profile2InitValue()

        Dim opt_file As String
        Dim ht As Hashtable

        ht = ApplicationIniValue
        opt_file = System.IO.Path.Combine(ApplicationPath, ApplicationIniFileName)

        Return write_ini_file(opt_file, ht)

    End Function

    Public Sub enable_save()
        Me.Button34.Enabled = True
    End Sub
    Public Sub disable_save()
        Me.Button34.Enabled = False
    End Sub

    ''' <summary>
    ''' Defaults are set first, and a readable saved profile then overrides the controls. The
    ''' globals RESULT_W, RESULT_H, X_DETAIL and Y_DETAIL are taken from the controls before that
    ''' profile is applied.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ApplicationPath = System.IO.Directory.GetCurrentDirectory()

        ' The slider starts empty and disabled until create_read_file_info fills the browse list.
        Me.TrackBar1.Minimum = 0
        Me.TrackBar1.Maximum = 0
        Me.TrackBar1.Value = 0
        Me.TrackBar1.Enabled = False

        ' The same NumericUpDown3 value serves as both the horizontal and vertical sampling step
        ' for get_pic_color.
        RESULT_W = CInt(NumericUpDown2.Value)
        RESULT_H = CInt(NumericUpDown1.Value)
        X_DETAIL = CInt(NumericUpDown3.Value)
        Y_DETAIL = CInt(NumericUpDown3.Value)
        TextBox5.Text = THUMB_CACHE_DIR

        TextBox3.Text = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)

        '保存されている設定がある場合にはそれを読み込む


        If (read_ini_file(ApplicationIniValue)) Then
            ' Runs only when the ini read succeeds, so a missing file leaves the defaults above in
            ' place.
            load_profile()
        End If

        'アプリケーションの最大出力サイズを更新
        update_image_max_label()

        '上書き保存はできない
        disable_save()

    End Sub

    Private Sub update_image_max_label()
        ' The label has to be refreshed whenever OUTPUT_IMAGE_MAX changes.
        Me.Label41.Text = "縦横とも写真枚数xサムネイルピクセルサイズは最大" & CStr(OUTPUT_IMAGE_MAX) & "ピクセルまでです"

    End Sub

    ''' <summary>
    ''' One handler serves previous (Button7), next (Button8), show current (Button9) and slider
    ''' moves. spin_idx is Static, so the position survives between calls.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click, Button8.Click, Button9.Click, TrackBar1.ValueChanged

        Static spin_idx As Integer = 0
        ' There is nothing to browse before a scan, or after one of a folder with no photos.
        If (slide_fname Is Nothing OrElse slide_fname.Length = 0) Then
            Return
        End If

        Dim btn As Button
        ' A slider event jumps straight to the slider value and is then treated like Button9,
        ' which applies no step.
        If (sender.GetType.Name = "TrackBar") Then
            spin_idx = Me.TrackBar1.Value
            btn = Me.Button9
        Else
            btn = CType(sender, Button)
        End If

        Select Case btn.Name
            Case "Button7"
                spin_idx -= 1
            Case "Button8"
                spin_idx += 1
            Case "Button9"
        End Select

        ' Clamping keeps Previous at 0 and Next at the last file instead of wrapping around.
        If (spin_idx < 0) Then
            spin_idx = 0
        ElseIf (spin_idx > slide_fname.GetUpperBound(0)) Then
            spin_idx = slide_fname.GetUpperBound(0)
        End If

        Me.TrackBar1.Value = spin_idx
        ' disp_pos, the file name lookup and draw_result all receive the same clamped position.
        disp_pos(spin_idx, slide_fname.Length)
        'ファイル名の由来してサムネイル場所を決める
        Dim fname As String = slide_fname(pos2idx(spin_idx))

        ' Both cache files are reused only when overwrite (CheckBox3) is off. If either file is
        ' missing, the photo is decoded again and both files are rewritten.
        If (CheckBox3.Checked = False And _
            exists_thumb_file(fname) = True And _
            exists_color_file(fname) = True) Then

            draw_and_read_pic(fname, spin_idx, True)

        Else

            draw_and_check_pic(fname, spin_idx)

        End If

        ' Gray mode converts the displayed photo in place after the color has already been drawn.
        If (is_gray_mode()) Then
            change_gray(CType(PictureBox1.Image, Bitmap))
            PictureBox1.Refresh()
        End If


    End Sub

    Public Sub disp_pos(ByVal idx As Integer, ByVal sum As Integer)

        ' This shows the position against the last index. For example, position 5 of 10 files
        ' reads "5/9".
        Me.Label1.Text = String.Format("{0}/{1}", idx, sum - 1)
        Me.Label1.Refresh()

    End Sub

    ''' <summary>
    ''' The old image is disposed and replaced by a blank bitmap of the same size, so the layout
    ''' does not jump.
    ''' </summary>
    Public Sub clear_original()

        If (PictureBox1.Image IsNot Nothing) Then
            Dim sz As New Size(PictureBox1.Image.Width, PictureBox1.Image.Height)
            PictureBox1.Image.Dispose()
            PictureBox1.Image = New Bitmap(sz.Width, sz.Height)
        End If

    End Sub


    Public Sub clear_result()

        ' The previous cell is forgotten so draw_result won't repaint a cell on the fresh bitmap.
        pallet_pos_old = -1
        If (PictureBox2.Image IsNot Nothing) Then
            Dim sz As New Size(RESULT_WIDTH, RESULT_HEIGHT)
            PictureBox2.Image.Dispose()
            PictureBox2.Image = New Bitmap(sz.Width, sz.Height)
        End If

    End Sub


    Public Sub init_bitmap(ByVal bmp As System.Drawing.Bitmap)

        Dim c As Color
        Dim xx, yy As Integer

        For yy = 0 To bmp_result.Height - 1
            For xx = 0 To bmp_result.Width - 1

                c = Color.FromArgb(0, 0, 0, 0)
                bmp_result.SetPixel(xx, yy, c)

            Next
        Next

    End Sub


    ''' <summary>
    ''' The image is detached from PictureBox3 before disposal so the control never paints a
    ''' disposed bitmap.
    ''' </summary>
    Public Sub clear_map_kaiga()

        If (bmp_result IsNot Nothing) Then
            Me.PictureBox3.Image = Nothing
            bmp_result.Dispose()
            bmp_result = Nothing

        End If

    End Sub
    Public Sub clear_original_kaiga()

        If (Me.PictureBox5.Image IsNot Nothing) Then
            Me.PictureBox5.Image.Dispose()
            Me.PictureBox5.Image = Nothing
            src_bmp.Dispose()
            src_bmp = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Fills the whole grid cell for position no with c. draw_result calls it with black to mark
    ''' the current cell.
    ''' </summary>
    Private Function draw_pallet_line(ByVal bmp As System.Drawing.Bitmap, ByVal c As System.Drawing.Color, ByVal no As Integer) As Boolean

        Dim xx, yy As Integer

        Dim cell_w As Integer = RESULT_W
        Dim cell_h As Integer = RESULT_H

        Dim result_col As Integer = RESULT_WIDTH \ cell_w
        Dim result_row As Integer = RESULT_HEIGHT \ cell_h

        If (no >= result_col * result_row) Then Return False

        Dim rr, cc As Integer
        ' Cells are numbered row by row. For example, with 40 columns, no = 85 gives row 2 and
        ' column 5, so the cell starts at x = 100 and y = 40 with 20-pixel cells.
        rr = no \ result_col
        cc = no - rr * result_col
        Me.Label2.Text = String.Format("row:{0},col:{1}", rr, cc)
        Me.Label2.Text &= vbCrLf & String.Format("x:{0},y{1}", cc * cell_w, rr * cell_h)
        Me.Label2.Text &= vbCrLf & String.Format("w:{0},h{1}", bmp.Width, bmp.Height)

        For yy = 0 To cell_h - 1
            Dim y_pos As Integer = rr * cell_h + yy
            ' Rows and columns past the bitmap edge are skipped, so partial cells at the border
            ' are clipped rather than throwing.
            If (y_pos >= bmp.Height) Then Continue For
            For xx = 0 To cell_w - 1
                Dim x_pos As Integer = (cc * cell_w) + xx
                If (x_pos >= bmp.Width) Then Exit For
                bmp.SetPixel(x_pos, y_pos, c)
            Next
        Next

        Return True

    End Function


    '
    'IN
    '    画像
    '    色
    '    場所
    'OUT
    '    画像を書き換える
    '
    Private Function draw_pallet(ByVal bmp As System.Drawing.Bitmap, ByVal c As System.Drawing.Color, ByVal no As Integer) As Boolean


        ' Fills grid cell no with color c and reports row, column and origin in Label2. It returns
        ' False only when no is beyond the grid capacity.
        Dim xx, yy As Integer
        Dim cell_w As Integer = RESULT_W
        Dim cell_h As Integer = RESULT_H
        Dim result_col As Integer = RESULT_WIDTH \ cell_w
        Dim result_row As Integer = RESULT_HEIGHT \ cell_h
        If (no >= result_col * result_row) Then Return False


        Dim rr, cc As Integer
        rr = no \ result_col
        cc = no - rr * result_col
        Me.Label2.Text = String.Format("row:{0},col:{1}", rr, cc)
        Me.Label2.Text &= vbCrLf & String.Format("x:{0},y{1}", cc * cell_w, rr * cell_h)
        Me.Label2.Text &= vbCrLf & String.Format("w:{0},h{1}", bmp.Width, bmp.Height)
        For yy = 0 To cell_h - 1
            Dim y_pos As Integer = rr * cell_h + yy
            If (y_pos >= bmp.Height) Then Continue For
            For xx = 0 To cell_w - 1
                Dim x_pos As Integer = (cc * cell_w) + xx
                If (x_pos >= bmp.Width) Then Exit For
                bmp.SetPixel(x_pos, y_pos, c)
            Next
        Next

        Return True

    End Function
    '
    'IN
    '    表示位置
    'OUT
    '    場所idx
    '    idxを求める処理 がグチャグチャしてるのでまとめる
    '
    Public Function pos2idx(ByVal no As Integer) As Integer

        ' Returns -1 before any scan or for a position outside slide_pos. draw_result treats -1 as
        ' "do not record".
        pos2idx = -1

        If (slide_pos Is Nothing) Then
            Return pos2idx
        End If

        If (0 <= no And no <= slide_pos.GetUpperBound(0)) Then
            pos2idx = slide_pos(no)
        End If

        Return pos2idx

    End Function


    ''' <summary>
    ''' Paints a color into its grid cell, moves the black cursor to that cell, and records the file
    ''' index under that color in pic_ht.
    ''' </summary>
    Private Function draw_result(ByVal c As System.Drawing.Color, _
                                 ByVal no As Integer) As Boolean

        Dim idx As Integer

        'グレーの場合はグレー化
        If (is_gray_mode()) Then
            ' In gray mode the converted color is both drawn and used as the pic_ht key.
            c = rgb2gray(c)
        End If


        If (PictureBox2.Image Is Nothing) Then

            Dim sz As New Size(RESULT_WIDTH, RESULT_HEIGHT)
            ' The result bitmap is created on first use at full result size.
            PictureBox2.Image = New Bitmap(sz.Width, sz.Height)
        End If

        If (draw_pallet(CType(PictureBox2.Image, Bitmap), c, no) = False) Then

            'ビットマップの対象座標よりも大きかったときは
            'ここに入力された色を表示しない 任意でチェックボックスをつける必要がある
            Return False

        End If

        ' The cell that held the cursor is repainted with its real color before the cursor moves.
        If (pallet_pos_old >= 0) Then draw_pallet(CType(PictureBox2.Image, Bitmap), pallet_color_old, pallet_pos_old)

        pallet_pos_old = no
        pallet_color_old = c

        ' The new cell was just filled with its color and is now covered by the black cursor. Its
        ' real color comes back when the next call restores pallet_pos_old.
        draw_pallet_line(CType(PictureBox2.Image, Bitmap), Color.Black, no)
        PictureBox2.Refresh()

        If (CheckBox6.Checked) Then
            ' With CheckBox6 checked, the raw slider position is recorded instead of the index
            ' mapped through slide_pos.
            idx = no
        Else
            idx = pos2idx(no)
        End If

        If (idx < 0) Then
            Return False
        End If

        'ベストな画像一覧登録
        If (pic_ht.ContainsKey(c)) Then

            Dim ht As Hashtable = CType(pic_ht.Item(c), Hashtable)

            If (Not ht.ContainsValue(idx)) Then
                ' The inner table works like a list: Count is used as the next key, and an index
                ' already present is not added again.
                ht.Item(ht.Count) = idx
                pic_ht.Item(c) = ht
            End If
        Else
            Dim ht As New Hashtable

            ht.Item(0) = idx
            pic_ht.Item(c) = ht
        End If

        Return True
    End Function

    Private Sub disp_text(ByVal text As String)

        Me.TextBox2.Text &= text & vbCrLf
        Me.TextBox2.Refresh()

    End Sub


    ''' <summary>
    ''' Disposes the box's previous image before loading a new one. If a cached thumbnail exists and
    ''' CheckBox5 is unchecked, the thumbnail is shown instead of the original.
    ''' </summary>
    Public Sub draw_picture(ByVal fname As String, ByVal picbox As PictureBox)

        If (picbox.Image IsNot Nothing) Then
            picbox.Image.Dispose()
            picbox.Image = Nothing
        End If

        Dim tmp_fname As String = get_thumb_fname(fname, bmp_thumb_size)
        If (System.IO.File.Exists(tmp_fname)) Then
            If (Not Me.CheckBox5.Checked) Then fname = tmp_fname
        End If

        picbox.Image = read_bitmap(fname)
        picbox.Refresh()

    End Sub

    Private Function read_bitmap(ByVal fname As String) As Bitmap

        read_bitmap = Nothing

        ' The stream stays open until the copy is made, and is closed even when decoding throws.
        Using fs As New FileStream(fname, FileMode.Open, FileAccess.Read)
            Dim img As System.Drawing.Image = Image.FromStream(fs)
            ' Copying into a new Bitmap gives an image that no longer depends on the stream, so
            ' the file isn't held open after return.
            read_bitmap = New Bitmap(img)
            img.Dispose()
            img = Nothing
        End Using

        Return read_bitmap

    End Function

    ''' <summary>
    ''' The color cache sits in THUMB_CACHE_DIR beside the photo. When colors come from thumbnails,
    ''' the size is part of the name, e.g. "a.jpg" at 60 becomes "a.jpg_60.rgb", so colors from
    ''' different sizes don't overwrite each other.
    ''' </summary>
    Private Function get_color_fname(ByVal fname As String) As String

        Dim folder_path As String = System.IO.Path.GetDirectoryName(fname)
        Dim base_name As String = System.IO.Path.GetFileName(fname)

        Dim t_path As String = System.IO.Path.Combine(folder_path, THUMB_CACHE_DIR)
        Dim t_fname As String

        If (CheckBox7.Checked) Then
            Dim thumb_size As Integer = CInt(NumericUpDown4.Value)
            t_fname = base_name & "_" & thumb_size.ToString & ".rgb"
        Else
            t_fname = base_name & ".rgb"
        End If

        Return System.IO.Path.Combine(t_path, t_fname)

    End Function

    Private Function get_thumb_fname(ByVal fname As String, Optional ByVal size As Integer = 60) As String

        Dim folder_path As String = System.IO.Path.GetDirectoryName(fname)
        Dim base_name As String = System.IO.Path.GetFileName(fname)

        Dim t_path As String = System.IO.Path.Combine(folder_path, THUMB_CACHE_DIR)
        Dim t_fname As String
        ' For example, "a.jpg" at size 60 becomes "a.jpg_60.png" in the cache folder.
        t_fname = base_name & "_" & size.ToString & ".png"

        Return System.IO.Path.Combine(t_path, t_fname)

    End Function

    Private Function draw_and_read_pic(ByVal fname As String, ByVal no As Integer, ByVal flag As Boolean) As Boolean

        If (flag) Then
            ' When flag is False only the cached color is drawn and the displayed photo is left
            ' unchanged.
            draw_picture(fname, Me.PictureBox1)
        End If

        Dim c As Color

        ' If the color file is missing, read_pic_color gives black and black is drawn.
        c = read_pic_color(get_color_fname(fname))
        draw_and_read_pic = draw_result(c, no)

        Return draw_and_read_pic

    End Function

    ''' <summary>
    ''' Returns True when the parent folder exists after the attempt. Creation errors are swallowed
    ''' and show up only as a False result.
    ''' </summary>
    Private Function create_cache_path(ByVal fname As String) As Boolean

        Dim parent = System.IO.Path.GetDirectoryName(fname)
        Dim ret As Boolean = False
        If (Not System.IO.Directory.Exists(parent)) Then
            Try
                System.IO.Directory.CreateDirectory(parent)
            Catch ex As Exception
            End Try

            If (System.IO.Directory.Exists(parent)) Then ret = True
        Else
            ret = True
        End If

        Return ret

    End Function

    Private Sub write_pic_color(ByVal fname As String, ByVal c As Color)

        create_cache_path(fname)
        '結果をカラーファイルに保存
        Dim fs As FileStream
        ' The cache format is a single "R,G,B" line in decimal, e.g. "12,200,7". Alpha is not
        ' stored.
        Dim tmp_str As String = String.Format("{0},{1},{2}", c.R, c.G, c.B)
        Dim sw As StreamWriter

        ' File.Create truncates an existing color file.
        fs = File.Create(fname)
        sw = New StreamWriter(fs)
        sw.WriteLine(tmp_str)
        sw.Flush()
        sw.Close()
        fs.Close()

    End Sub

    Private Function read_pic_color(ByVal fname As String) As Color

        If (Not System.IO.File.Exists(fname)) Then Return Color.Black

        Dim fs As New StreamReader(fname, Encoding.Default)
        Dim color_str As String = fs.ReadLine
        fs.Close()
        ' A line without three comma-separated integers throws from the index or from CInt.
        Dim color_a() As String = color_str.Split(CChar(","))
        Dim c As Color = System.Drawing.Color.FromArgb(255, CInt(color_a(0)), CInt(color_a(1)), CInt(color_a(2)))
        Return c

    End Function

    ''' <summary>
    ''' Returns the new thumbnail bitmap, which the caller owns and must dispose.
    ''' </summary>
    Private Function write_pic_thumbnail(ByVal original As System.Drawing.Bitmap, _
                                     ByVal thumb_size As Integer, _
                                     ByVal fname As String) As System.Drawing.Bitmap

        create_cache_path(fname)
        ' CheckBox9 is passed through as get_thumbnail_image's keep_aspect flag. The PNG
        ' overwrites any existing file.
        Dim bmp As Bitmap = CType(get_thumbnail_image(original, thumb_size, CheckBox9.Checked), Bitmap)
        bmp.Save(fname, System.Drawing.Imaging.ImageFormat.Png)

        Return bmp

    End Function


    ''' <summary>
    ''' Loads the photo, writes a fresh thumbnail and color cache, then draws the color.
    ''' </summary>
    Private Function draw_and_check_pic(ByVal fname As String, ByVal no As Integer) As Boolean

        Dim avg_color As Color
        Dim b As Bitmap

        '表示する必要があるの再び焼き直し
        draw_picture(fname, Me.PictureBox1)
        ' The thumbnail is made from whatever draw_picture put in PictureBox1, which may already
        ' be a cached thumbnail rather than the original.
        b = write_pic_thumbnail(CType(PictureBox1.Image, Bitmap), bmp_thumb_size, _
                                          get_thumb_fname(fname, bmp_thumb_size))

        If (CheckBox7.Checked) Then

            avg_color = get_pic_color(b)

        Else

            avg_color = get_pic_color(CType(PictureBox1.Image, Bitmap))

        End If

        ' The thumbnail is released only after it has served as the color source.
        b.Dispose()
        b = Nothing
        write_pic_color(get_color_fname(fname), avg_color)
        draw_and_check_pic = draw_result(avg_color, no)

    End Function

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click

        ' The dialog opens on the current folder text and updates the text only when confirmed
        ' with OK.
        Dim myFolderDialog As New FolderBrowserDialog()

        'ダイアログボックスの説明文を指定する
        myFolderDialog.Description = "フォルダを指定してください。"

        'デフォルトのフォルダを指示する 初期値はデスクトップ
        myFolderDialog.RootFolder = Environment.SpecialFolder.Desktop

        '初期選択するフォルダを指定する
        myFolderDialog.SelectedPath = Me.TextBox3.Text

        '新しいフォルダを作成するボタンを表示する（Win2000以降）
        myFolderDialog.ShowNewFolderButton = True

        'ダイアログボックスを表示する
        If (myFolderDialog.ShowDialog(Me) = DialogResult.OK) Then
            Me.TextBox3.Text = myFolderDialog.SelectedPath
        End If

    End Sub

    Private Function exists_thumb_file(ByVal fname As String) As Boolean

        ' サムネイルデータが存在するか返す
        Dim t_file As String = get_thumb_fname(fname, CInt(NumericUpDown4.Value))
        Return System.IO.File.Exists(t_file)

    End Function
    Private Function exists_color_file(ByVal fname As String) As Boolean

        ' ピクセルデータが存在するか返す
        Dim t_file As String = get_color_fname(fname)
        Return System.IO.File.Exists(t_file)

    End Function

End Class
