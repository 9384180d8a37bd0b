' Settings-panel and housekeeping handlers for the main form. They keep the split-size inputs
' within the output pixel budget and show the resulting sheet count. They switch the thumbnail
' order between file-name order and colour-brightness order and redraw the result. They also guard
' closing and handle teardown against running worker threads and an unsaved result. Most handlers
' end by calling enable_save, while Button34 calls disable_save only after save_profile succeeds;
' shared state such as src_bmp, slide_fname, slide_pos, pic_ht and bmp_result is only read or
' reset here.
Imports System.Windows.Forms
Imports System.Threading
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Delegate Sub SetBmpResultDelegate(ByVal text As String)
    Public Delegate Sub DispMessageDelegate(ByVal text As String)
    Public Delegate Sub DispPosDelegate(ByVal idx As Integer, ByVal sum As Integer)
    Public Delegate Sub WriteThumbResultDelegate(ByVal text As String)
    Public Delegate Function DrawAndCheckPicDelegate(ByVal fname As String, ByVal no As Integer) As Boolean
    Public Delegate Function DrawAndReadPicDelegate(ByVal fname As String, ByVal no As Integer, ByVal flag As Boolean) As Boolean
    Public Delegate Sub EnableCreateButtonDelegate()
    Public Delegate Sub EnablePalletButtonDelegate()

    Public Delegate Function IsRunningCreateResultDelegate() As Boolean
    Public Delegate Function IsRunningCreatePalletDelegate() As Boolean

    '取得した写真を保持するための構造体
    Public Structure str_data
        Dim sum As Integer    '取得した総データ数
        Dim c As String      '取得したカラーコード
        Dim sort As Integer  '取得時にならんでいた順番
        Public Sub New(ByVal c As String, ByVal sort As Integer, ByVal sum As Integer)
            Me.c = c
            Me.sort = sort
            Me.sum = sum
        End Sub
    End Structure

    Public Structure picture_struct
        Dim distance As Integer
        Dim c As Color
        Dim idx_ht As Hashtable
    End Structure

    ''' <summary>
    ''' In sort_pos_by_color the brightness field holds the length of the RGB vector (0 to 442).
    ''' </summary>
    Public Structure color_struct
        Dim brightness As Integer
        Dim c As Color
        ''' <summary>
        ''' ht is the table stored in pic_ht under colour c; sort_pos_by_color reads its Values as
        ''' file indices.
        ''' </summary>
        Dim ht As Hashtable
    End Structure

    ''' <summary>
    ''' Pixel budget taken from NumericUpDown7; adjust_bunkatsu_setting divides it by the split unit
    ''' to cap the width and height inputs.
    ''' </summary>
    Private OUTPUT_IMAGE_MAX As Integer
    ''' <summary>
    ''' Follows TextBox5 on every text change.
    ''' </summary>
    Private THUMB_CACHE_DIR As String
    Private Const RESULT_WIDTH As Integer = 400
    Private Const RESULT_HEIGHT As Integer = 300
    Private RESULT_W, RESULT_H, X_DETAIL, Y_DETAIL As Integer
    Private bmp_thumb_size As Integer
    Private pallet_pos_old As Integer = -1
    Private pallet_color_old As Color
    Private art_ht As New Hashtable

    ''' <summary>
    ''' Both thread fields are aborted and joined in OnHandleDestroyed if still alive.
    ''' </summary>
    Private thr_pallet As Thread 'パレット作成中のスレッド
    Private thr_result As Thread 'ピクチャー検索中のスレッド

    Friend WithEvents NumericUpDown4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDown9 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown7 As System.Windows.Forms.NumericUpDown

    ''' <summary>
    ''' Caps nud so that its value times the split unit from NumericUpDown4 stays within
    ''' OUTPUT_IMAGE_MAX, shows that cap in lbl_page and shows the current pixel size in lbl_cur.
    ''' The cap uses integer division, so a budget of 4000 with a unit of 16 gives 250, and a value
    ''' of 100 then shows 1600px.
    ''' </summary>
    Public Sub adjust_bunkatsu_setting(ByVal nud As NumericUpDown, ByVal lbl_page As Label, ByVal lbl_cur As Label)
        Dim tmp_page_max, tmp_bunkatsu As Integer

        tmp_bunkatsu = System.Convert.ToInt32(Me.NumericUpDown4.Value)
        tmp_page_max = OUTPUT_IMAGE_MAX \ tmp_bunkatsu
        lbl_page.Text = "最大" & tmp_page_max & "枚"

        ' Changing Value raises ValueChanged, so for NumericUpDown9 or NumericUpDown10
        ' Panel_SettingChanged runs again before this method continues.
        If nud.Value > tmp_page_max Then
            nud.Value = tmp_page_max
        End If

        nud.Maximum = tmp_page_max
        lbl_cur.Text = "現在" & nud.Value * tmp_bunkatsu & "px"
    End Sub

    Private Sub Panel_SettingChanged( _
       ByVal sender As System.Object, _
       ByVal e As EventArgs) _
      Handles NumericUpDown4.ValueChanged, _
              NumericUpDown6.ValueChanged, _
              NumericUpDown7.ValueChanged, _
              NumericUpDown9.ValueChanged, _
              NumericUpDown10.ValueChanged, _
              RadioButton1.CheckedChanged, _
              RadioButton2.CheckedChanged, _
              CheckBox5.CheckedChanged, _
              CheckBox8.CheckedChanged, _
              CheckBox9.CheckedChanged

        ' Only NumericUpDown senders do work here; radio buttons and check boxes fall straight
        ' through to enable_save. Each control is then matched by its Name string, so a renamed
        ' control would no longer reach its branch.
        If sender.GetType.Name = "NumericUpDown" Then
            Dim tmp_nud As NumericUpDown
            tmp_nud = sender

            Dim flag As Boolean = False
            ' A new split unit changes the caps of both the height input (NumericUpDown9 with
            ' labels 44 and 46) and the width input (NumericUpDown10 with labels 45 and 47).
            If tmp_nud.Name = "NumericUpDown4" Then
                flag = True
                adjust_bunkatsu_setting(NumericUpDown9, Me.Label44, Me.Label46)
                adjust_bunkatsu_setting(NumericUpDown10, Me.Label45, Me.Label47)
            End If

            If tmp_nud.Name = "NumericUpDown9" Then
                flag = True
                Me.Label46.Text = "現在" & (NumericUpDown9.Value * NumericUpDown4.Value) & "px"
            End If

            If tmp_nud.Name = "NumericUpDown10" Then
                flag = True
                Me.Label47.Text = "現在" & (NumericUpDown10.Value * NumericUpDown4.Value) & "px"
            End If

            ' The new budget is stored first because both adjust_bunkatsu_setting calls below read
            ' OUTPUT_IMAGE_MAX.
            If tmp_nud.Name = "NumericUpDown7" Then
                flag = True

                OUTPUT_IMAGE_MAX = Convert.ToInt32(NumericUpDown7.Value)
                update_image_max_label()

                adjust_bunkatsu_setting(NumericUpDown9, Me.Label44, Me.Label46)
                adjust_bunkatsu_setting(NumericUpDown10, Me.Label45, Me.Label47)

                Me.Label46.Text = "現在" & (NumericUpDown9.Value * NumericUpDown4.Value) & "px"
                Me.Label47.Text = "現在" & (NumericUpDown10.Value * NumericUpDown4.Value) & "px"
            End If

            ' NumericUpDown6 never sets flag, so its changes only reach enable_save.
            If flag Then
                Dim src_w, src_h, unit_bunkatsu, src_w_px, src_h_px As Integer
                Dim dst_w, dst_h As Integer
                Dim x_unit As Integer
                Dim y_unit As Integer

                If Not src_bmp Is Nothing Then
                    src_w = src_bmp.Width
                    src_h = src_bmp.Height

                    unit_bunkatsu = Convert.ToInt32(NumericUpDown4.Value)
                    src_w_px = src_w * unit_bunkatsu
                    src_h_px = src_h * unit_bunkatsu
                    dst_w = Convert.ToInt32(NumericUpDown10.Value)
                    dst_h = Convert.ToInt32(NumericUpDown9.Value)

                    x_unit = unit_bunkatsu * dst_w
                    y_unit = unit_bunkatsu * dst_h

                    ' The split unit cancels out, so the count is ceil(source width /
                    ' NumericUpDown10) across and ceil(source height / NumericUpDown9) down. For
                    ' example, a source 120 wide with unit 16 and width 50 gives ceil(1920 / 800)
                    ' = 3. The / operator divides as Double, so Math.Ceiling sees the fraction.
                    Dim sheet_x As Double = Math.Ceiling(src_w_px / x_unit)
                    Dim sheet_y As Double = Math.Ceiling(src_h_px / y_unit)

                    Label51.Text = "出力個数：横" & sheet_x & "個x縦" & sheet_y & "個"
                End If
            End If
        End If

        enable_save()

    End Sub

    ''' <summary>
    ''' Checked sorts slide_pos by file name and unchecked sorts it by colour brightness. Either
    ''' way, the result is then cleared and every position i is redrawn with the colour read for
    ''' file pos2idx(i).
    ''' </summary>
    Private Sub CheckBox6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox6.CheckedChanged

        '元画像が取得されていない場合は何もせずに終了
        If slide_fname Is Nothing Then
            Exit Sub
        End If

        'ファイル名順

        If Me.CheckBox6.Checked Then
            sort_pos_by_fname()
            Me.CheckBox6.Text = "明るさ順"
        Else
            ' On a count mismatch sort_pos_by_color sets Checked back to True, which re-enters
            ' this handler before this call returns, and that call's caption is kept.
            sort_pos_by_color()
            If Not Me.CheckBox6.Checked Then Me.CheckBox6.Text = "ファイル名順"
        End If

        Me.CheckBox6.Refresh()

        ' After a count mismatch the nested handler run has already redrawn, and execution still
        ' comes back here, so the file-name order is drawn a second time.
        clear_result()

        Dim i As Integer
        Dim tmp_c As Color
        Dim tmp_flag As Boolean

        ' The Boolean returned by draw_result is not used.
        For i = 0 To slide_fname.GetUpperBound(0)
            tmp_c = read_pic_color(get_color_fname(slide_fname(pos2idx(i))))
            tmp_flag = draw_result(tmp_c, i)

        Next

    End Sub
    ''' <summary>
    ''' Rebuilds slide_pos so files follow the brightness of their colour key in pic_ht, where
    ''' brightness is the rounded RGB vector length: (100,100,100) gives 173, and both (255,0,0) and
    ''' (0,0,255) give 255. If either count check fails, it sets CheckBox6.Checked, which falls back
    ''' to file-name order through CheckBox6_CheckedChanged.
    ''' </summary>
    Private Sub sort_pos_by_color()

        ' Both arrays get one slot per colour; with an empty pic_ht they are empty and the loops
        ' below do nothing.
        Dim tmp_pic(pic_ht.Count - 1) As color_struct
        Dim tmp_color_data(pic_ht.Count - 1) As Integer

        Dim c As Color
        Dim tmp_key As Object
        Dim seq_pic, sort_idx, tmp_max As Integer

        seq_pic = 0
        For Each tmp_key In pic_ht.Keys
            c = tmp_key
            ' CInt widens each Byte before squaring; the Double result is rounded when stored in
            ' the Integer field.
            tmp_pic(seq_pic).brightness = Math.Sqrt(Math.Pow(CInt(c.R), 2) + Math.Pow(CInt(c.G), 2) + Math.Pow(CInt(c.B), 2))
            tmp_pic(seq_pic).c = c
            tmp_pic(seq_pic).ht = pic_ht.Item(tmp_key)
            ' A parallel key array lets Array.Sort reorder tmp_pic by brightness.
            tmp_color_data(seq_pic) = tmp_pic(seq_pic).brightness

            seq_pic += 1
        Next

        If seq_pic <> pic_ht.Count Then
            MessageBox.Show("カラーコードの配列に不整合が発生しています" & vbCrLf _
                & "sum:" & seq_pic & ",count:" & pic_ht.Count & vbCrLf _
                & "安全のためファイル名順に並び替えます")
            Me.CheckBox6.Checked = True
            Exit Sub
        Else
            ' Sorts tmp_pic ascending by the matching keys; Array.Sort is not stable, so colours
            ' of equal brightness come out in no fixed order.
            Array.Sort(tmp_color_data, tmp_pic)

            seq_pic = 0
            tmp_max = tmp_pic.GetUpperBound(0)
            For sort_idx = 0 To tmp_max
                Dim tmp_ht_keys As Hashtable = tmp_pic(sort_idx).ht

                ' The values of each colour's table are file indices. They fill slide_pos in
                ' ascending brightness, and within one colour in the table's own enumeration
                ' order. seq_pic counts every value; only those that fit are written, so a
                ' surplus reaches the count check below.
                For Each tmp_key In tmp_ht_keys.Values
                    If seq_pic < slide_pos.Length Then slide_pos(seq_pic) = tmp_key
                    seq_pic += 1
                Next
            Next

            ' The number of indices placed must equal the number of files; a shortfall or surplus
            ' means slide_pos does not hold each file exactly once.
            If seq_pic <> slide_fname.Length Then
                MessageBox.Show("ファイル数(" & seq_pic & ")と明るさチェックしたファイル数(" & slide_fname.Length & ")が一致しません" & vbCrLf _
                    & "安全のためファイル名順に並び替えます")
                Me.CheckBox6.Checked = True
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies TextBox2's text to the clipboard, passing True so the data stays after the
    ''' application exits; empty text is not copied.
    ''' </summary>
    Private Sub Button33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button33.Click
        Dim obj As New DataObject()
        Dim flag As Boolean

        'クリップボードにコピー
        Dim tmp_str As String = TextBox2.Text()

        If tmp_str <> "" Then
            obj.SetData(tmp_str)
            flag = send_clipboard(obj, True)

            If Not flag Then
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks in two independent steps: once while a result is being generated and once while
    ''' thumb_result_save is set. Cancelling either prompt sets e.Cancel and stops closing, and
    ''' agreeing to the first still leads to the second.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Dim dr As DialogResult

        If Is_Running_Create_Result() Then
            dr = MessageBox.Show("画像を生成中ですが、終了してもよろしいですか？", _
                          "終了確認", _
                          MessageBoxButtons.OKCancel)
            If dr = DialogResult.Cancel Then
                'キャンセル時
                e.Cancel = True
                Exit Sub
            Else
                e.Cancel = False
            End If
        End If

        If thumb_result_save Then
            dr = MessageBox.Show("結果画像を保存していませんが、終了してもよろしいですか？", _
                          "終了確認", _
                          MessageBoxButtons.OKCancel)
            If dr = DialogResult.Cancel Then
                'キャンセル時
                e.Cancel = True
                Exit Sub
            Else
                e.Cancel = False
            End If
        End If
    End Sub


    Private Sub Button35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button35.Click
        Me.Close()
    End Sub

    Private Sub Button34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button34.Click
        If Not save_profile() Then
            MessageBox.Show("保存できませんでした", ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            disable_save()
        End If

    End Sub

    ''' <summary>
    ''' Discards the loaded file list and colour table; with slide_fname Nothing,
    ''' CheckBox6_CheckedChanged exits at once until the list is filled again.
    ''' </summary>
    Private Sub CheckBox7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox7.CheckedChanged

        slide_fname = Nothing
        pic_ht.Clear()

        clear_result()

        enable_save()

    End Sub

    ''' <summary>
    ''' The workers are stopped before the base class handles the destroyed handle, and Join waits
    ''' for each one to end. SyncLock Me serialises this with other code that locks the form.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(ByVal e As System.EventArgs)
        SyncLock Me
            If (thr_result IsNot Nothing) AndAlso thr_result.IsAlive Then
                thr_result.Abort()
                thr_result.Join()
            End If

            If (thr_pallet IsNot Nothing) AndAlso thr_pallet.IsAlive Then
                thr_pallet.Abort()
                thr_pallet.Join()
            End If
        End SyncLock

        MyBase.OnHandleDestroyed(e)
    End Sub

    ''' <summary>
    ''' Scales bmp_result to fit PictureBox3 by the smaller of the two ratios and centres it. For
    ''' example, an 800x400 bitmap in a 400x300 box gets ratio 0.5 and is drawn at 400x200, 50
    ''' pixels down.
    ''' </summary>
    Private Sub PictureBox3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox3.Paint

        ' BMP　オブジェクトがない場合は描画しない
        If bmp_result Is Nothing Then
            Exit Sub
        End If

        ' 描画するビットマップオブジェクトをロック
        SyncLock bmp_result_lock
            ' Drawing runs under bmp_result_lock, so code that changes bmp_result from another
            ' thread must take the same lock.
            Dim g As Graphics = e.Graphics

            If True Then 'BMPを中央ぞろえで描画 
                ' 描画先とするImageクラスの設定を作成するため 幅と比率を計算する 
                Dim region As System.Drawing.Rectangle = New Rectangle(0, 0, PictureBox3.Width, PictureBox3.Height)
                Dim img_size As System.Drawing.SizeF = New SizeF(bmp_result.Width, bmp_result.Height)
                Dim ratio As Single = Math.Min(region.Width / img_size.Width, region.Height / img_size.Height)

                img_size.Width *= ratio
                img_size.Height *= ratio

                ' 中央ぞろえになるように、描画する
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(bmp_result, _
                     region.X + (region.Width - img_size.Width) / 2, _
                     region.Y + (region.Height - img_size.Height) / 2, _
                     img_size.Width, _
                     img_size.Height)
            Else
                e.Graphics.DrawImage(bmp_result, 0, 0, bmp_result.Width, bmp_result.Height)
            End If

        End SyncLock
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        MessageBox.Show("Version " & Module1.ApplicationVersion, ApplicationName)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        save_bitmap(PictureBox1.Image)
    End Sub

    ''' <summary>
    ''' Converts src_bmp to gray through change_gray and then shows it in PictureBox5.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        If src_bmp Is Nothing Then
            Exit Sub
        End If

        change_gray(src_bmp)

        If Not PictureBox5.Image Is Nothing Then
            PictureBox5.Image.Dispose()
            PictureBox5.Image = Nothing
        End If

        ' PictureBox5 gets its own copy, so disposing it on the next click leaves src_bmp
        ' untouched; the previous image is disposed first to release it.
        PictureBox5.Image = New Bitmap(src_bmp)
        PictureBox5.Refresh()

    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged
        THUMB_CACHE_DIR = TextBox5.Text
        enable_save()
    End Sub

    Private Sub Button24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button24.Click

        Dim tmp_sum As Integer = 0

        If bmp_thumb_result Is Nothing Then
            Exit Sub
        End If

        tmp_sum = get_color_sum(bmp_thumb_result)

        MessageBox.Show(String.Format("{0}x{1},{2}色あります", bmp_thumb_result.Width, bmp_thumb_result.Height, tmp_sum), "写真で絵画")

    End Sub

    ''' <summary>
    ''' The width and height inputs are editable only while CheckBox12 is checked.
    ''' </summary>
    Private Sub CheckBox12_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox12.CheckedChanged
        Me.NumericUpDown9.Enabled = Me.CheckBox12.Checked
        Me.NumericUpDown10.Enabled = Me.CheckBox12.Checked
        enable_save()
    End Sub

    Private Sub Button25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button25.Click
        Dim msg As String = ""

        msg += String.Format("合計物理メモリ:{0}KB", My.Computer.Info.TotalPhysicalMemory) & vbCrLf
        msg += String.Format("利用可能物理メモリ:{0}KB", My.Computer.Info.AvailablePhysicalMemory) & vbCrLf
        msg += String.Format("合計仮想メモリ:{0}KB", My.Computer.Info.TotalVirtualMemory) & vbCrLf
        msg += String.Format("利用可能仮想メモリ:{0}KB", My.Computer.Info.AvailableVirtualMemory) & vbCrLf

        MessageBox.Show(msg, ApplicationName)
    End Sub

End Class
