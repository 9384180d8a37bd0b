' Turns src_bmp into a mosaic: each pixel colour is matched to the nearest palette colours in
' pic_ht, and the colour read for the chosen slide is written into bmp_result; a thumbnail tile
' can also go into bmp_thumb_result. The candidate list for each source colour is cached in
' map_ht, so a colour is matched only once per run. create_result drives the run, choosing either
' draw_picture_art_one or draw_picture_art_array, which splits the output into sheets saved as
' numbered BMP files. The run reaches the form through Me.Invoke with the stored marshaler
' delegates, to check whether it should go on, report progress and re-enable the button. The
' remaining handlers load, shrink, count, save and search these bitmaps.
Imports System.IO
Imports System.Drawing.Imaging
Imports ImageAvgColor.Module1

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Slide file names indexed by slide index; get_map_color reads an entry with the index stored
    ''' in a palette entry.
    ''' </summary>
    Private slide_fname() As String
    ''' <summary>
    ''' sort_pos_by_fname fills this with positions, so it must be at least as long as slide_fname.
    ''' </summary>
    Private slide_pos() As Integer
    ''' <summary>
    ''' Keys are palette Colors. Values are what get_pic_candidates stores as idx_ht, which
    ''' get_map_color reads as a Hashtable whose key 0 is a slide index.
    ''' </summary>
    Private pic_ht As New System.Collections.Hashtable
    ''' <summary>
    ''' Cache keyed by source pixel colour. Each value is the Hashtable returned by
    ''' get_pic_candidates, so each distinct colour is matched only once per run.
    ''' </summary>
    Private map_ht As New System.Collections.Hashtable
    ''' <summary>
    ''' Source image read pixel by pixel; Button27 replaces it with a shrunk copy.
    ''' </summary>
    Private src_bmp As System.Drawing.Bitmap
    ''' <summary>
    ''' Output image written by get_art_pixel; draw_picture_art_one needs it already sized like
    ''' src_bmp, while draw_picture_art_array rebuilds it itself.
    ''' </summary>
    Private bmp_result As System.Drawing.Bitmap
    ''' <summary>
    ''' Tile image; array mode creates it once at bmp_array_width by bmp_array_height and reuses it
    ''' for every sheet, while draw_picture_art_one uses it as it is.
    ''' </summary>
    Private bmp_thumb_result As System.Drawing.Bitmap
    ''' <summary>
    ''' Size of one sheet in source pixels; for example picture_x 50 and sheet_x 3 give bmp_result a
    ''' width of 150, and sheet column 1 covers x 50 to 99.
    ''' </summary>
    Private bmp_array_picture_x As Integer
    Private bmp_array_picture_y As Integer
    ''' <summary>
    ''' Number of sheets across and down.
    ''' </summary>
    Private bmp_array_sheet_x As Integer
    Private bmp_array_sheet_y As Integer
    ''' <summary>
    ''' Size of bmp_thumb_result in array mode.
    ''' </summary>
    Private bmp_array_width As Integer
    Private bmp_array_height As Integer
    ''' <summary>
    ''' True selects draw_picture_art_array; it also keeps thumb_result_save False after a run.
    ''' </summary>
    Private bmp_array_flag As Boolean
    ''' <summary>
    ''' Prefix of the sheet files, which are saved as prefix_0.bmp, prefix_1.bmp and so on.
    ''' </summary>
    Private bmp_array_fname As String
    ''' <summary>
    ''' Fill colour for sheet pixels that lie past the right or bottom edge of src_bmp.
    ''' </summary>
    Private bmp_array_bgcolor As Color
    Private create_thumb_flag As Boolean
    ''' <summary>
    ''' Set True by create_result after a run that was not cancelled, and back to False by Button20
    ''' after a successful save.
    ''' </summary>
    Private result_save As Boolean
    ''' <summary>
    ''' Set True only after a non-array run with thumbnails, and back to False by Button23 after a
    ''' successful save.
    ''' </summary>
    Private thumb_result_save As Boolean
    ''' <summary>
    ''' Text collected during a run and shown by create_result when the run stops on an error.
    ''' </summary>
    Private error_message As String
    ''' <summary>
    ''' Lock shared by get_art_pixel and compose_software_name around drawing on the result bitmaps.
    ''' </summary>
    Private bmp_result_lock As New Object
    ''' <summary>
    ''' Delegates created once and handed to Me.Invoke, so the run can call these form members on
    ''' the form's thread.
    ''' </summary>
    Private DispMessageMarshaler As DispMessageDelegate = AddressOf disp_message
    Private SetBmpResultMarshaler As SetBmpResultDelegate = AddressOf Set_bmp_result
    Private EnableCreateButtonMarshaler As EnableCreateButtonDelegate = AddressOf Enable_Create_Button
    Private WriteThumbResultMarshaler As WriteThumbResultDelegate = AddressOf write_thumb_result
    Private IsRunningCreateResultMarshaler As IsRunningCreateResultDelegate = AddressOf Is_Running_Create_Result
    Private DispPosMarshaler As DispPosDelegate = AddressOf disp_pos
    Private DrawAndReadPicMarshaler As DrawAndReadPicDelegate = AddressOf draw_and_read_pic
    Private DrawAndCheckPicMarshaler As DrawAndCheckPicDelegate = AddressOf draw_and_check_pic
    Private IsRunningCreatePalletMarshaler As IsRunningCreatePalletDelegate = AddressOf Is_Running_Create_Pallet
    Private EnablePalletButtonMarshaler As EnablePalletButtonDelegate = AddressOf Enable_Pallet_Button

    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Target size passed to get_thumbnail_image when Button27 shrinks src_bmp.
    ''' </summary>
    Friend WithEvents NumericUpDown5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    ''' <summary>
    ''' Percentage that sets how far a palette colour may lie beyond the nearest one and still be a
    ''' candidate in get_pic_candidates.
    ''' </summary>
    Friend WithEvents NumericUpDown6 As System.Windows.Forms.NumericUpDown

    ''' <summary>
    ''' Returns Black when the cache holds Nothing (get_pic_candidates does this for an empty
    ''' palette) or a table without key 0; otherwise only the nearest candidate, key 0, is used.
    ''' </summary>
    Private Function get_map_color(ByVal ht As System.Collections.Hashtable) As System.Drawing.Color
        If ht IsNot Nothing AndAlso ht.ContainsKey(0) Then
        Else
            Return Color.Black
        End If
        ' Candidates are stored in ascending distance, so key 0 is the nearest palette entry, and
        ' key 0 of that entry is a slide index.
        Dim inner_ht As System.Collections.Hashtable = ht.Item(0)
        Dim slide_idx As Integer = inner_ht.Item(0)
        Dim ret As System.Drawing.Color
        ' The colour comes from the file tied to the slide through get_color_fname and
        ' read_pic_color, not from the palette key itself.
        ret = read_pic_color(get_color_fname(Me.slide_fname(slide_idx)))
        Dim gray_flag As Boolean = is_gray_mode()
        If gray_flag Then
            ret = rgb2gray(ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns True on error. It reads the source pixel, gets the cached candidates (filling the
    ''' cache on a miss), writes the mapped colour into bmp_result at the same x,y and returns the
    ''' source colour, the mapped colour and the file name found for the source colour through the
    ''' ByRef arguments.
    ''' </summary>
    Public Function get_art_pixel(ByVal x As Integer, ByVal y As Integer, ByRef art_color As Color, ByRef pic_color As Color, ByRef fname As String) As Boolean
        Dim error_flag As Boolean = False
        Try
            art_color = src_bmp.GetPixel(x, y)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, ApplicationName)
            error_flag = True
        End Try
        ' Cache keyed by exact source colour; an image where 1000 pixels share one colour calls
        ' get_pic_candidates only once for them.
        If Not map_ht.ContainsKey(art_color) Then
            map_ht.Item(art_color) = get_pic_candidates(art_color)
        End If

        pic_color = get_map_color(map_ht.Item(art_color))
        ' Taken because compose_software_name draws on bmp_result under the same lock.
        SyncLock bmp_result_lock
            Try
                bmp_result.SetPixel(x, y, pic_color)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, ApplicationName)
                error_flag = True
            End Try
        End SyncLock

        fname = get_pic_color_file(art_color)
        Return error_flag
    End Function

    ''' <summary>
    ''' Returns True when the run is stopped or fails. col_sheet steps down the sheets and row_sheet
    ''' steps across them. Each sheet's pixels are mapped into bmp_result at full-image coordinates
    ''' and drawn into bmp_thumb_result at sheet-local coordinates. When thumbnails are on, that
    ''' bitmap is stamped and saved after each sheet.
    ''' </summary>
    Public Function draw_picture_art_array() As Boolean
        Dim error_flag As Boolean = False

        If Not Me.bmp_result Is Nothing Then
            Me.bmp_result.Dispose()
            Me.bmp_result = Nothing
        End If
        ' The result covers the whole grid of sheets, so it can be larger than src_bmp; the extra
        ' pixels get bmp_array_bgcolor below.
        Me.bmp_result = New Bitmap(bmp_array_picture_x * bmp_array_sheet_x, bmp_array_picture_y * bmp_array_sheet_y)
        Dim array_idx As Integer = 0

        For col_sheet As Integer = 0 To bmp_array_sheet_y - 1
            For row_sheet As Integer = 0 To bmp_array_sheet_x - 1
                If Me.bmp_thumb_result Is Nothing Then
                    Me.bmp_thumb_result = New Bitmap(bmp_array_width, bmp_array_height)
                End If
                Dim art_fname As String = ""
                Dim offset_y As Integer = col_sheet * bmp_array_picture_y
                Dim end_y As Integer = offset_y + bmp_array_picture_y - 1

                For y As Integer = offset_y To end_y

                    Dim t1 As Integer = Environment.TickCount
                    Dim offset_x As Integer = row_sheet * bmp_array_picture_x
                    Dim end_x As Integer = offset_x + bmp_array_picture_x - 1
                    For x As Integer = offset_x To end_x
                        Try
                            ' Asks the form on every pixel whether the run should go on; if Invoke
                            ' throws, error_flag keeps its last value.
                            error_flag = Not Me.Invoke(IsRunningCreateResultMarshaler)
                        Catch ex As Exception
                        End Try
                        If error_flag Then
                            Exit For
                        End If
                        Dim avg_art_color As System.Drawing.Color
                        Dim avg_pic_color As System.Drawing.Color

                        ' With a source 120 wide, picture_x 50 and sheet_x 3, the last sheet
                        ' covers x 100 to 149: x 100 to 119 are mapped and x 120 to 149 are filled
                        ' with the background colour.
                        If x < src_bmp.Width And y < src_bmp.Height Then
                            error_flag = get_art_pixel(x, y, avg_art_color, avg_pic_color, art_fname)
                            If error_flag Then
                                Exit For
                            End If
                            If create_thumb_flag Then
                                ' The tile goes to sheet-local coordinates, so the same
                                ' bmp_thumb_result serves every sheet; each local coordinate is
                                ' visited, through either draw_pic_thumb or draw_pic_background.
                                If Not draw_pic_thumb(avg_art_color, bmp_thumb_result, x - offset_x, y - offset_y, art_fname) Then
                                    error_flag = True
                                    Exit For
                                End If
                            End If
                        Else
                            '幅がはみ出る場合の空白を住める
                            bmp_result.SetPixel(x, y, bmp_array_bgcolor)
                            If create_thumb_flag Then
                                If Not Me.draw_pic_background(bmp_array_bgcolor, Me.bmp_thumb_result, x - offset_x, y - offset_y) Then
                                    error_flag = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next x
                    ' Exit For above leaves only the x loop, so the error is checked again here to
                    ' leave the y loop.
                    If error_flag Then
                        Exit For
                    End If

                    Dim t2 As Integer = Environment.TickCount
                    Try
                        ' Progress shows the sheet number out of the total, the seconds spent on
                        ' this row, the row within the sheet and the rows per sheet; for example
                        ' array_idx 0 in a 2 by 2 grid gives (1/4), and 1500 ticks give 1.5
                        ' seconds.
                        Dim mes As String = "(" & (array_idx + 1) & "/" & bmp_array_sheet_x * bmp_array_sheet_y & "):" & (t2 - t1) / 1000 & "秒/" & (y - offset_y) + 1 & "行目" & vbCrLf & "全体で" & bmp_array_picture_y & "行"
                        Dim strs(0) As String
                        strs(0) = mes
                        Me.Invoke(SetBmpResultMarshaler, strs)
                    Catch ex As Exception

                    End Try
                Next y
                If create_thumb_flag Then
                    Me.compose_software_name(bmp_thumb_result, 400)
                    Try
                        ' Files are named fname_0.bmp, fname_1.bmp and so on. array_idx advances
                        ' once per sheet, here or in the Else below.
                        Dim fname As String = Me.bmp_array_fname & "_" & array_idx & ".bmp"
                        bmp_thumb_result.Save(fname, System.Drawing.Imaging.ImageFormat.Bmp)
                        array_idx += 1
                        ' array_idx has already advanced, so the message counts sheets from 1.
                        If Not File.Exists(fname) Then
                            Me.error_message += array_idx & "枚目の画像保存に失敗しました" & vbCrLf
                            error_flag = True
                        End If

                    Catch ex As Exception
                        MsgBox("保存に失敗しました。" & vbCrLf & "理由：" & ex.Message)
                        error_flag = True
                    End Try
                    If error_flag Then
                        ' A failed save or a stop ends the whole run here, leaving the sheets that
                        ' follow undrawn and unsaved.
                        Return error_flag
                    End If
                Else
                    array_idx += 1
                End If
            Next row_sheet
        Next col_sheet

        Return error_flag
    End Function

    ''' <summary>
    ''' Returns True when stopped or failed. It maps every pixel of src_bmp into bmp_result at the
    ''' same coordinates, which Button17 prepares as a copy of src_bmp. When thumbnails are on, it
    ''' also draws the tile for each pixel into bmp_thumb_result at that x,y.
    ''' </summary>
    Public Function draw_picture_art_one() As Boolean
        Dim error_flag As Boolean = False
        Dim width As Integer = src_bmp.Width
        Dim height As Integer = src_bmp.Height

        Dim art_fname As String = ""
        For y As Integer = 0 To height - 1
            Dim t1 As Integer = Environment.TickCount
            For x As Integer = 0 To width - 1
                Try
                    error_flag = Not Me.Invoke(IsRunningCreateResultMarshaler)
                Catch ex As Exception

                End Try
                If error_flag Then
                    Exit For
                End If
                Dim avg_art_color As System.Drawing.Color
                Dim avg_pic_color As System.Drawing.Color
                error_flag = get_art_pixel(x, y, avg_art_color, avg_pic_color, art_fname)
                If error_flag Then
                    Me.error_message += "draw_picture_art_one>get_art_pixel" & vbCrLf
                    Exit For
                End If
                If create_thumb_flag Then
                    If Not draw_pic_thumb(avg_art_color, bmp_thumb_result, x, y, art_fname) Then
                        error_flag = True 'エラーで中断
                        Exit For
                    End If
                End If
            Next x
            If error_flag Then
                Exit For
            End If

            Dim t2 As Integer = Environment.TickCount
            Try
                ' Seconds spent on this row, the row number from 1, and the total row count, sent
                ' to Set_bmp_result.
                Dim mes As String = (t2 - t1) / 1000 & "秒/" & y + 1 & "行目" & vbCrLf & "全体で" & height & "行"
                Dim strs(0) As String
                strs(0) = mes
                Me.Invoke(SetBmpResultMarshaler, strs)
            Catch ex As Exception

            End Try
        Next y

        Return error_flag
    End Function

    ''' <summary>
    ''' Clears the cache first: it is keyed only by source colour, so without this, candidates from
    ''' an earlier palette or range setting would be reused. It then runs one of the two drawing
    ''' methods, stamps the name, reports the time and sets the save flags.
    ''' </summary>
    Public Sub create_result()
        Me.map_ht.Clear()
        If create_thumb_flag Then
            Try
                Dim strs(0) As String
                strs(0) = "処理時間を計測中"
                Me.Invoke(DispMessageMarshaler, strs)
            Catch ex As Exception

            End Try
        End If
        Dim t1 As Integer = Environment.TickCount
        Dim cancel_flag As Boolean = False

        If bmp_array_flag Then
            cancel_flag = draw_picture_art_array()
        Else
            cancel_flag = draw_picture_art_one()
        End If

        ' The name is stamped even when the run was stopped, so a partial result also carries it.
        Me.compose_software_name(Me.bmp_result)

        If create_thumb_flag Then
            Me.compose_software_name(Me.bmp_thumb_result, 400)

        End If
        Dim t2 As Integer = Environment.TickCount
        Try
            Dim mes As String = "所要時間は" & (t2 - t1) / 1000 & "秒です。" & vbCrLf
            Dim strs(0) As String
            strs(0) = mes
            Me.Invoke(WriteThumbResultMarshaler, strs)
        Catch ex As Exception

        End Try
        ' cancel_flag is True both for a user stop and for an error; if the form still reports the
        ' run as going, the stop came from an error and the collected message is shown.
        If cancel_flag Then
            Dim is_running As Boolean
            is_running = Me.Invoke(IsRunningCreateResultMarshaler)
            If is_running Then
                Dim mes As String = ""
                mes += "サムネイル描画で何らかのエラーが発生しました"
                mes += vbCrLf + Me.error_message
                System.Windows.Forms.MessageBox.Show(mes, ApplicationName)
            End If

            Try
                Me.Invoke(Me.EnableCreateButtonMarshaler)
            Catch ex As Exception

            End Try
        Else
            Try
                Dim strs(0) As String
                strs(0) = String.Format("合計所要時間は{0}秒でした", (t2 - t1) / 1000)
                Me.Invoke(DispMessageMarshaler, strs)
            Catch ex As Exception

            End Try
            Try
                Me.Invoke(Me.EnableCreateButtonMarshaler)
            Catch ex As Exception

            End Try
            ' Set only when the run finished without a stop or error.
            Me.result_save = True

            If create_thumb_flag Then
                ' Array mode has already written each sheet to its own file, so the thumbnail is
                ' not marked for saving.
                If Me.bmp_array_flag Then
                    Me.thumb_result_save = False
                Else
                    Me.thumb_result_save = True
                End If
            End If
        End If

    End Sub

    Private Sub compose_software_name(ByVal bmp As System.Drawing.Bitmap, Optional ByVal font_size As Integer = 14)
        ' The program's name goes in the bottom right corner, inside the picture. PictureBox3_Paint
        ' may be painting bmp_result meanwhile, so the drawing takes its lock.
        SyncLock bmp_result_lock
            Using g As Graphics = Graphics.FromImage(bmp), fnt As New Font(FontFamily.GenericSansSerif, font_size)
                Dim sz As SizeF = g.MeasureString(ApplicationName, fnt)
                ' Math.Max keeps the text origin inside the bitmap: a bitmap 100 wide with text
                ' 150 wide draws from x 0, and the text is clipped on the right.
                g.DrawString(ApplicationName, fnt, Brushes.White, Math.Max(0, bmp.Width - sz.Width), Math.Max(0, bmp.Height - sz.Height))
            End Using
        End SyncLock
        ' The result on screen is painted again, now with the name.
        If bmp Is bmp_result Then Me.BeginInvoke(New MethodInvoker(AddressOf PictureBox3.Refresh))
    End Sub

    ''' <summary>
    ''' Replaces bmp_result with a fresh copy of src_bmp, so it has the size draw_picture_art_one
    ''' writes into, and clears the old image in PictureBox3 before repainting it.
    ''' </summary>
    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click '処理を実行します
        If Me.src_bmp Is Nothing Then
            Return
        End If
        If Not Me.PictureBox3.Image Is Nothing Then
            Me.PictureBox3.Image.Dispose()
            Me.PictureBox3.Image = Nothing
        End If
        Try
            If Not Me.bmp_result Is Nothing Then
                Me.bmp_result.Dispose()
                Me.bmp_result = Nothing
            End If
            Me.bmp_result = New System.Drawing.Bitmap(Me.src_bmp)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ApplicationName)
        End Try
        If Me.bmp_result Is Nothing Then
            Return
        End If
        Me.PictureBox3.Refresh()

    End Sub

    ''' <summary>
    ''' Returns a Hashtable keyed 0,1,2,... in ascending distance, whose values are the idx_ht of
    ''' the palette entries within range of the nearest one, or Nothing when pic_ht is empty.
    ''' Because the nearest entry is always within range of itself, a non-empty palette gives at
    ''' least one candidate.
    ''' </summary>
    Private Function get_pic_candidates(ByVal art_c As System.Drawing.Color) As System.Collections.Hashtable
        ' With an empty palette these are zero-length arrays, and the loop below leaves ct at 0.
        Dim distance(Me.pic_ht.Count - 1) As Integer
        Dim ps(Me.pic_ht.Count - 1) As picture_struct
        Dim ct As Integer = 0
        Dim ky As Object
        For Each ky In Me.pic_ht.Keys
            Dim c As System.Drawing.Color = ky
            Dim dt As Integer = get_distance(art_c, c)
            distance(ct) = dt
            ps(ct).distance = dt
            ps(ct).c = c
            ps(ct).idx_ht = Me.pic_ht.Item(ky)
            ct += 1
        Next
        If ct <= 0 Then
            Return Nothing
        End If
        ' Sorts the distance keys and reorders ps along with them; Array.Sort is not stable, so
        ' entries at equal distance can come in any order.
        System.Array.Sort(distance, ps)
        Dim range As Integer
        If Me.NumericUpDown6.Value = 0 Then
            range = 0
        Else
            ' range is the diagonal of an RGB cube whose side is p percent of 255; for p 10 it is
            ' 25.5 times the square root of 3, about 44.17, stored as 44.
            range = Math.Sqrt((255 * Me.NumericUpDown6.Value / 100) ^ 2 * 3)
        End If
        Dim min_distance As Integer = ps(0).distance
        'RGBの3軸の要素全てがこの範囲にある色を選択
        ct = 0
        Dim ht As System.Collections.Hashtable = New Hashtable
        For i As Integer = 0 To ps.GetUpperBound(0)
            ' With range 0 only entries tied with the nearest distance are kept, and the loop
            ' stops at the first entry out of range, since the list is sorted.
            If ps(i).distance - min_distance <= range Then
                ht.Item(ct) = ps(i).idx_ht
                ct += 1
            Else
                Exit For
            End If
        Next

        Return ht
    End Function

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click '色合わせ写真の色数を表示します
        If Me.bmp_result Is Nothing Then
            Exit Sub
        End If
        Dim sum As Integer = 0
        ' Counts the distinct colours through get_color_sum and shows them with the result size.
        sum = get_color_sum(bmp_result)
        System.Windows.Forms.MessageBox.Show(String.Format("{0}x{1},{2}色あります", bmp_result.Width, bmp_result.Height, sum), "写真で絵画")
    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click 'マップをクリアします

        clear_map_kaiga()
    End Sub

    Private Sub Button20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button20.Click '写真で絵画結果の画像を保存します
        Dim stats As Boolean = save_bitmap(Me.bmp_result)
        If stats Then
            Me.result_save = False
        End If
    End Sub

    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click '写真の色数を表示します
        ' The palette size is the number of keys in pic_ht.
        System.Windows.Forms.MessageBox.Show(Me.pic_ht.Count & "色あります", "写真のパレット色")
    End Sub

    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click '原画をクリアします
        clear_original_kaiga()
    End Sub

    Private Sub Button26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button26.Click '原画の色数を表示します
        If Me.PictureBox1.Image Is Nothing Then
            Exit Sub
        End If
        Dim sum As Integer = 0
        sum = get_color_sum(Me.PictureBox1.Image)
        System.Windows.Forms.MessageBox.Show(String.Format("{0}x{1},{2}色あります", Me.PictureBox1.Image.Width, Me.PictureBox1.Image.Height, sum), "写真の原画")
    End Sub

    Private Sub Button27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button27.Click '縮小して描画します
        If Me.src_bmp Is Nothing Then
            Return
        End If

        ' Shrinks src_bmp to the size set in NumericUpDown5, converts it to grey in grey mode and
        ' replaces the old bitmap, which is disposed.
        Dim dst As Bitmap = Module1.get_thumbnail_image(Me.src_bmp, System.Convert.ToInt32(Me.NumericUpDown5.Value), True)

        Dim gray_flag As Boolean = is_gray_mode()
        If gray_flag Then
            change_gray(dst)
        End If

        Me.src_bmp.Dispose()
        Me.src_bmp = Nothing

        Me.src_bmp = dst
        If Not Me.PictureBox5.Image Is Nothing Then
            Me.PictureBox5.Image.Dispose()
            Me.PictureBox5.Image = Nothing
        End If
        ' PictureBox5 gets its own copy, so disposing its image later leaves src_bmp intact.
        Me.PictureBox5.Image = New System.Drawing.Bitmap(Me.src_bmp)
        Me.PictureBox5.Refresh()
    End Sub

    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click '写真で絵画(サムネイル展開)結果の画像を保存します
        Dim stats As Boolean = save_bitmap(Me.bmp_thumb_result)
        If stats Then
            Me.thumb_result_save = False
        Else
            System.Windows.Forms.MessageBox.Show("画像の保存に失敗しました", ApplicationName)
        End If
    End Sub

    Private Sub Button28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button28.Click '色合わせ写真をファイルに保存します
        save_bitmap(Me.src_bmp)
    End Sub

    Private Sub Button29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button29.Click 'BMPファイルを開きます
        Dim filename As String = ""
        Dim ofd As New OpenFileDialog
        ofd.Filter = "BMP (*.BMP)|*.bmp|All files (*.*)|*.*"
        ofd.FilterIndex = 1
        If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        filename = ofd.FileName
        If IO.File.Exists(filename) = False Then
            System.Windows.Forms.MessageBox.Show("写真で絵画(サムネイル展開)ファイル" & filename & "を開けません")
            Exit Sub
        End If

        If Not Me.bmp_thumb_result Is Nothing Then
            Me.bmp_thumb_result.Dispose()
            Me.bmp_thumb_result = Nothing
        End If
        ' Loads a saved thumbnail result into bmp_thumb_result, for example to search it with
        ' Button31.
        Me.bmp_thumb_result = read_bitmap(filename)
    End Sub

    Private Sub Button30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button30.Click
        Dim filename As String = ""
        Dim ofd As New OpenFileDialog
        ofd.Filter = "PNG (*.PNG)|*.png|All files (*.*)|*.*"
        ofd.FilterIndex = 1
        If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        filename = ofd.FileName
        If IO.File.Exists(filename) = False Then
            System.Windows.Forms.MessageBox.Show("サムネイル" & filename & "を開けません")
            Exit Sub
        End If
        ' Shows the chosen PNG in PictureBox6, writes its size to Label15 and Label16, and
        ' converts it to grey in grey mode so it can match greyscale results in Button31.
        draw_picture(filename, Me.PictureBox6)

        If Not Me.PictureBox6.Image Is Nothing Then
            Me.Label15.Text = Me.PictureBox6.Image.Width
            Me.Label16.Text = Me.PictureBox6.Image.Height
        End If
        Dim gray_flag As Boolean = is_gray_mode()
        If gray_flag Then
            change_gray(Me.PictureBox6.Image)
            Me.PictureBox6.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Looks for grid cells of bmp_thumb_result whose pixels all equal the PictureBox6 image,
    ''' comparing exact Color values and moving to the next cell at the first mismatch.
    ''' </summary>
    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        Dim found_count As Integer
        Dim thumbnail_image As Bitmap = Me.PictureBox6.Image
        If Me.bmp_thumb_result Is Nothing OrElse thumbnail_image Is Nothing Then
            Exit Sub
        End If
        Dim pic_width As Integer = thumbnail_image.Width
        Dim pic_height As Integer = thumbnail_image.Height
        ' Integer division drops partial cells; a result 1000 wide with a 64 wide thumbnail gives
        ' 15 columns, and the last 40 pixels are not searched.
        Dim div_x As Integer = bmp_thumb_result.Width \ pic_width
        Dim div_y As Integer = bmp_thumb_result.Height \ pic_height
        found_count = 0
        For y_idx As Integer = 0 To div_y - 1
            For x_idx As Integer = 0 To div_x - 1
                ' The search runs on the form's thread, so the label is refreshed by hand to show
                ' the current cell.
                Label21.Text = String.Format("x:{0},y:{1}", x_idx, y_idx)
                Label21.Refresh()
                Dim match As Boolean = True
                For y2 As Integer = 0 To pic_height - 1
                    Dim yy As Integer = y_idx * pic_height + y2
                    For x2 As Integer = 0 To pic_width - 1
                        Dim xx As Integer = x_idx * pic_width + x2
                        Dim c1 As Color = thumbnail_image.GetPixel(x2, y2)
                        Dim c2 As Color = bmp_thumb_result.GetPixel(xx, yy)
                        If c1 <> c2 Then
                            match = False
                            Exit For
                        End If
                    Next
                    If Not match Then
                        Exit For
                    End If
                Next
                If match Then
                    ' Reports cell indices, not pixels; multiply by the thumbnail size to get the
                    ' pixel position.
                    TextBox2.Text += String.Format("FOUND:x={0},y={1}", x_idx, y_idx) & vbCrLf
                    found_count += 1
                End If
            Next
        Next
        If found_count > 0 Then
            TextBox2.Text &= found_count & "箇所のブロックが見つかりました" & vbCrLf
        Else
            TextBox2.Text &= "ブロックは存在しませんでした" & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Sets slide_pos to 0, 1, 2 and so on, one entry per slide_fname entry, without reordering
    ''' anything.
    ''' </summary>
    Private Sub sort_pos_by_fname()
        For idx As Integer = 0 To slide_fname.GetUpperBound(0)
            slide_pos(idx) = idx
        Next
    End Sub

End Class
