<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.NumericUpDown3 = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.NumericUpDown4 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CheckBox11 = New System.Windows.Forms.CheckBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.NumericUpDown5 = New System.Windows.Forms.NumericUpDown()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button28 = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.NumericUpDown6 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.CheckBox12 = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown7 = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.NumericUpDown9 = New System.Windows.Forms.NumericUpDown()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.NumericUpDown10 = New System.Windows.Forms.NumericUpDown()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Button29 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button33 = New System.Windows.Forms.Button()
        Me.Button34 = New System.Windows.Forms.Button()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Button35 = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Size = New System.Drawing.Size(432, 826)
        Me.GroupBox1.Text = "写真フォルダとパレット"
        '
        'GroupBox2
        '
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Location = New System.Drawing.Point(448, 8)
        Me.GroupBox2.Size = New System.Drawing.Size(420, 826)
        Me.GroupBox2.Text = "元の絵と写真で絵画"
        '
        'GroupBox3
        '
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Location = New System.Drawing.Point(876, 8)
        Me.GroupBox3.Size = New System.Drawing.Size(370, 140)
        Me.GroupBox3.Text = "サムネイル展開の検索"
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(10, 23)
        Me.Label4.AutoSize = True
        Me.Label4.Text = "写真フォルダ"
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Location = New System.Drawing.Point(90, 20)
        Me.TextBox3.Size = New System.Drawing.Size(262, 23)
        '
        'Button12
        '
        Me.Button12.Name = "Button12"
        Me.Button12.Location = New System.Drawing.Point(356, 19)
        Me.Button12.Size = New System.Drawing.Size(66, 25)
        Me.Button12.Text = "参照..."
        '
        'CheckBox2
        '
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Location = New System.Drawing.Point(10, 48)
        Me.CheckBox2.Size = New System.Drawing.Size(175, 22)
        Me.CheckBox2.Text = "サブフォルダも含める"
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Location = New System.Drawing.Point(190, 46)
        Me.Button1.Size = New System.Drawing.Size(232, 25)
        Me.Button1.Text = "写真の枚数を確認"
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(10, 79)
        Me.Label5.AutoSize = True
        Me.Label5.Text = "キャッシュフォルダ"
        '
        'TextBox5
        '
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Location = New System.Drawing.Point(130, 76)
        Me.TextBox5.Size = New System.Drawing.Size(180, 23)
        Me.TextBox5.Text = "thumb_cache"
        '
        'Label6
        '
        Me.Label6.Name = "Label6"
        Me.Label6.Location = New System.Drawing.Point(10, 106)
        Me.Label6.AutoSize = True
        Me.Label6.Text = "セル幅"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Location = New System.Drawing.Point(62, 104)
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown2.Size = New System.Drawing.Size(50, 23)
        '
        'Label7
        '
        Me.Label7.Name = "Label7"
        Me.Label7.Location = New System.Drawing.Point(122, 106)
        Me.Label7.AutoSize = True
        Me.Label7.Text = "セル高さ"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Location = New System.Drawing.Point(186, 104)
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown1.Size = New System.Drawing.Size(50, 23)
        '
        'Label8
        '
        Me.Label8.Name = "Label8"
        Me.Label8.Location = New System.Drawing.Point(246, 106)
        Me.Label8.AutoSize = True
        Me.Label8.Text = "色の調査間隔"
        '
        'NumericUpDown3
        '
        Me.NumericUpDown3.Name = "NumericUpDown3"
        Me.NumericUpDown3.Location = New System.Drawing.Point(342, 104)
        Me.NumericUpDown3.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown3.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumericUpDown3.Size = New System.Drawing.Size(50, 23)
        '
        'Label9
        '
        Me.Label9.Name = "Label9"
        Me.Label9.Location = New System.Drawing.Point(10, 134)
        Me.Label9.AutoSize = True
        Me.Label9.Text = "サムネイルサイズ"
        '
        'NumericUpDown4
        '
        Me.NumericUpDown4.Name = "NumericUpDown4"
        Me.NumericUpDown4.Location = New System.Drawing.Point(130, 132)
        Me.NumericUpDown4.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.NumericUpDown4.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown4.Value = New Decimal(New Integer() {32, 0, 0, 0})
        Me.NumericUpDown4.Size = New System.Drawing.Size(60, 23)
        '
        'CheckBox3
        '
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Location = New System.Drawing.Point(10, 160)
        Me.CheckBox3.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox3.Text = "キャッシュを作り直す"
        '
        'CheckBox5
        '
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Location = New System.Drawing.Point(215, 160)
        Me.CheckBox5.Size = New System.Drawing.Size(207, 22)
        Me.CheckBox5.Text = "元の写真を表示"
        '
        'CheckBox7
        '
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Location = New System.Drawing.Point(10, 184)
        Me.CheckBox7.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox7.Text = "サムネイルから色を取る"
        '
        'CheckBox9
        '
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Location = New System.Drawing.Point(215, 184)
        Me.CheckBox9.Size = New System.Drawing.Size(207, 22)
        Me.CheckBox9.Text = "縦横比を保つ"
        '
        'CheckBox8
        '
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Location = New System.Drawing.Point(10, 208)
        Me.CheckBox8.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox8.Text = "グレー表示"
        '
        'CheckBox6
        '
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Location = New System.Drawing.Point(215, 208)
        Me.CheckBox6.Checked = True
        Me.CheckBox6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox6.Size = New System.Drawing.Size(207, 22)
        Me.CheckBox6.Text = "明るさ順"
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Location = New System.Drawing.Point(10, 234)
        Me.Button2.Size = New System.Drawing.Size(412, 28)
        Me.Button2.Text = "フォルダ内の写真ファイルから近似色/サムネイルキャッシュを生成"
        '
        'CheckBox11
        '
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Location = New System.Drawing.Point(400, 48)
        Me.CheckBox11.Visible = False
        Me.CheckBox11.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox11.Text = "パレット生成中"
        '
        'PictureBox2
        '
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Location = New System.Drawing.Point(10, 268)
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Size = New System.Drawing.Size(402, 302)
        '
        'TrackBar1
        '
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Location = New System.Drawing.Point(10, 574)
        Me.TrackBar1.Size = New System.Drawing.Size(412, 45)
        '
        'Button7
        '
        Me.Button7.Name = "Button7"
        Me.Button7.Location = New System.Drawing.Point(10, 620)
        Me.Button7.Size = New System.Drawing.Size(60, 25)
        Me.Button7.Text = "前へ"
        '
        'Button8
        '
        Me.Button8.Name = "Button8"
        Me.Button8.Location = New System.Drawing.Point(74, 620)
        Me.Button8.Size = New System.Drawing.Size(60, 25)
        Me.Button8.Text = "次へ"
        '
        'Button9
        '
        Me.Button9.Name = "Button9"
        Me.Button9.Location = New System.Drawing.Point(138, 620)
        Me.Button9.Size = New System.Drawing.Size(66, 25)
        Me.Button9.Text = "再表示"
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.Location = New System.Drawing.Point(212, 624)
        Me.Label1.Size = New System.Drawing.Size(210, 18)
        '
        'PictureBox1
        '
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Location = New System.Drawing.Point(10, 650)
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.Size = New System.Drawing.Size(202, 152)
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Location = New System.Drawing.Point(220, 650)
        Me.Label2.Size = New System.Drawing.Size(202, 48)
        '
        'Label3
        '
        Me.Label3.Name = "Label3"
        Me.Label3.Location = New System.Drawing.Point(220, 700)
        Me.Label3.Size = New System.Drawing.Size(202, 18)
        '
        'Button4
        '
        Me.Button4.Name = "Button4"
        Me.Button4.Location = New System.Drawing.Point(220, 722)
        Me.Button4.Size = New System.Drawing.Size(100, 25)
        Me.Button4.Text = "写真を保存"
        '
        'Button6
        '
        Me.Button6.Name = "Button6"
        Me.Button6.Location = New System.Drawing.Point(322, 722)
        Me.Button6.Size = New System.Drawing.Size(100, 25)
        Me.Button6.Text = "写真をクリア"
        '
        'Button26
        '
        Me.Button26.Name = "Button26"
        Me.Button26.Location = New System.Drawing.Point(220, 750)
        Me.Button26.Size = New System.Drawing.Size(100, 25)
        Me.Button26.Text = "写真の色数"
        '
        'Button10
        '
        Me.Button10.Name = "Button10"
        Me.Button10.Location = New System.Drawing.Point(322, 750)
        Me.Button10.Size = New System.Drawing.Size(100, 25)
        Me.Button10.Text = "パレットを保存"
        '
        'Button21
        '
        Me.Button21.Name = "Button21"
        Me.Button21.Location = New System.Drawing.Point(220, 778)
        Me.Button21.Size = New System.Drawing.Size(100, 25)
        Me.Button21.Text = "パレットの色数"
        '
        'Button5
        '
        Me.Button5.Name = "Button5"
        Me.Button5.Location = New System.Drawing.Point(322, 778)
        Me.Button5.Size = New System.Drawing.Size(100, 25)
        Me.Button5.Text = "パレットをクリア"
        '
        'Label10
        '
        Me.Label10.Name = "Label10"
        Me.Label10.Location = New System.Drawing.Point(10, 23)
        Me.Label10.AutoSize = True
        Me.Label10.Text = "元の絵"
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Location = New System.Drawing.Point(60, 20)
        Me.TextBox4.Size = New System.Drawing.Size(232, 23)
        '
        'Button14
        '
        Me.Button14.Name = "Button14"
        Me.Button14.Location = New System.Drawing.Point(296, 19)
        Me.Button14.Size = New System.Drawing.Size(56, 25)
        Me.Button14.Text = "参照..."
        '
        'Button13
        '
        Me.Button13.Name = "Button13"
        Me.Button13.Location = New System.Drawing.Point(356, 19)
        Me.Button13.Size = New System.Drawing.Size(56, 25)
        Me.Button13.Text = "読込"
        '
        'PictureBox5
        '
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Location = New System.Drawing.Point(10, 48)
        Me.PictureBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox5.Size = New System.Drawing.Size(202, 152)
        '
        'Label11
        '
        Me.Label11.Name = "Label11"
        Me.Label11.Location = New System.Drawing.Point(220, 51)
        Me.Label11.AutoSize = True
        Me.Label11.Text = "縮小サイズ"
        '
        'NumericUpDown5
        '
        Me.NumericUpDown5.Name = "NumericUpDown5"
        Me.NumericUpDown5.Location = New System.Drawing.Point(312, 48)
        Me.NumericUpDown5.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown5.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown5.Value = New Decimal(New Integer() {50, 0, 0, 0})
        Me.NumericUpDown5.Size = New System.Drawing.Size(60, 23)
        '
        'Button27
        '
        Me.Button27.Name = "Button27"
        Me.Button27.Location = New System.Drawing.Point(220, 76)
        Me.Button27.Size = New System.Drawing.Size(95, 25)
        Me.Button27.Text = "縮小"
        '
        'Button11
        '
        Me.Button11.Name = "Button11"
        Me.Button11.Location = New System.Drawing.Point(318, 76)
        Me.Button11.Size = New System.Drawing.Size(95, 25)
        Me.Button11.Text = "グレー化"
        '
        'Button16
        '
        Me.Button16.Name = "Button16"
        Me.Button16.Location = New System.Drawing.Point(220, 104)
        Me.Button16.Size = New System.Drawing.Size(95, 25)
        Me.Button16.Text = "色数"
        '
        'Button22
        '
        Me.Button22.Name = "Button22"
        Me.Button22.Location = New System.Drawing.Point(318, 104)
        Me.Button22.Size = New System.Drawing.Size(95, 25)
        Me.Button22.Text = "クリア"
        '
        'Button28
        '
        Me.Button28.Name = "Button28"
        Me.Button28.Location = New System.Drawing.Point(220, 132)
        Me.Button28.Size = New System.Drawing.Size(95, 25)
        Me.Button28.Text = "保存"
        '
        'Label12
        '
        Me.Label12.Name = "Label12"
        Me.Label12.Location = New System.Drawing.Point(10, 208)
        Me.Label12.AutoSize = True
        Me.Label12.Text = "色の許容範囲(%)"
        '
        'NumericUpDown6
        '
        Me.NumericUpDown6.Name = "NumericUpDown6"
        Me.NumericUpDown6.Location = New System.Drawing.Point(140, 205)
        Me.NumericUpDown6.Value = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown6.Size = New System.Drawing.Size(60, 23)
        '
        'CheckBox1
        '
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Location = New System.Drawing.Point(10, 232)
        Me.CheckBox1.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox1.Text = "サムネイル展開も生成"
        '
        'CheckBox4
        '
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Location = New System.Drawing.Point(212, 232)
        Me.CheckBox4.Checked = True
        Me.CheckBox4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox4.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox4.Text = "キャッシュのサムネイルを使う"
        '
        'CheckBox13
        '
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Location = New System.Drawing.Point(10, 256)
        Me.CheckBox13.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox13.Text = "高速描画"
        '
        'RadioButton1
        '
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Location = New System.Drawing.Point(212, 256)
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Size = New System.Drawing.Size(95, 22)
        Me.RadioButton1.Text = "白い余白"
        '
        'RadioButton2
        '
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Location = New System.Drawing.Point(310, 256)
        Me.RadioButton2.Size = New System.Drawing.Size(100, 22)
        Me.RadioButton2.Text = "黒い余白"
        '
        'CheckBox12
        '
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Location = New System.Drawing.Point(10, 280)
        Me.CheckBox12.Size = New System.Drawing.Size(200, 22)
        Me.CheckBox12.Text = "分割して保存"
        '
        'NumericUpDown7
        '
        ' Its value reaches OUTPUT_IMAGE_MAX through Panel_SettingChanged, which divides by
        ' NumericUpDown4: so NumericUpDown4 is set first, NumericUpDown9 and 10 after.
        Me.NumericUpDown7.Name = "NumericUpDown7"
        Me.NumericUpDown7.Location = New System.Drawing.Point(130, 380)
        Me.NumericUpDown7.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.NumericUpDown7.Minimum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.NumericUpDown7.Value = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.NumericUpDown7.Size = New System.Drawing.Size(80, 23)
        '
        'Label13
        '
        Me.Label13.Name = "Label13"
        Me.Label13.Location = New System.Drawing.Point(10, 307)
        Me.Label13.AutoSize = True
        Me.Label13.Text = "縦の枚数"
        '
        'NumericUpDown9
        '
        Me.NumericUpDown9.Name = "NumericUpDown9"
        Me.NumericUpDown9.Location = New System.Drawing.Point(80, 304)
        Me.NumericUpDown9.Enabled = False
        Me.NumericUpDown9.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown9.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown9.Size = New System.Drawing.Size(60, 23)
        '
        'Label44
        '
        Me.Label44.Name = "Label44"
        Me.Label44.Location = New System.Drawing.Point(148, 307)
        Me.Label44.Size = New System.Drawing.Size(100, 18)
        '
        'Label46
        '
        Me.Label46.Name = "Label46"
        Me.Label46.Location = New System.Drawing.Point(252, 307)
        Me.Label46.Size = New System.Drawing.Size(160, 18)
        '
        'Label14
        '
        Me.Label14.Name = "Label14"
        Me.Label14.Location = New System.Drawing.Point(10, 333)
        Me.Label14.AutoSize = True
        Me.Label14.Text = "横の枚数"
        '
        'NumericUpDown10
        '
        Me.NumericUpDown10.Name = "NumericUpDown10"
        Me.NumericUpDown10.Location = New System.Drawing.Point(80, 330)
        Me.NumericUpDown10.Enabled = False
        Me.NumericUpDown10.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown10.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown10.Size = New System.Drawing.Size(60, 23)
        '
        'Label45
        '
        Me.Label45.Name = "Label45"
        Me.Label45.Location = New System.Drawing.Point(148, 333)
        Me.Label45.Size = New System.Drawing.Size(100, 18)
        '
        'Label47
        '
        Me.Label47.Name = "Label47"
        Me.Label47.Location = New System.Drawing.Point(252, 333)
        Me.Label47.Size = New System.Drawing.Size(160, 18)
        '
        'Label51
        '
        Me.Label51.Name = "Label51"
        Me.Label51.Location = New System.Drawing.Point(10, 358)
        Me.Label51.Size = New System.Drawing.Size(400, 18)
        '
        'Label17
        '
        Me.Label17.Name = "Label17"
        Me.Label17.Location = New System.Drawing.Point(10, 383)
        Me.Label17.AutoSize = True
        Me.Label17.Text = "最大出力サイズ"
        '
        'Label41
        '
        Me.Label41.Name = "Label41"
        Me.Label41.Location = New System.Drawing.Point(10, 408)
        Me.Label41.Size = New System.Drawing.Size(400, 34)
        '
        'Button15
        '
        Me.Button15.Name = "Button15"
        Me.Button15.Location = New System.Drawing.Point(10, 444)
        Me.Button15.BackColor = System.Drawing.Color.RoyalBlue
        Me.Button15.ForeColor = System.Drawing.Color.White
        Me.Button15.Size = New System.Drawing.Size(400, 30)
        Me.Button15.Text = "写真で絵画を生成"
        '
        'CheckBox10
        '
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Location = New System.Drawing.Point(390, 280)
        Me.CheckBox10.Visible = False
        Me.CheckBox10.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox10.Text = "生成中"
        '
        'PictureBox3
        '
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Location = New System.Drawing.Point(10, 480)
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Size = New System.Drawing.Size(402, 302)
        '
        'Button17
        '
        Me.Button17.Name = "Button17"
        Me.Button17.Location = New System.Drawing.Point(10, 786)
        Me.Button17.Size = New System.Drawing.Size(98, 25)
        Me.Button17.Text = "元に戻す"
        '
        'Button18
        '
        Me.Button18.Name = "Button18"
        Me.Button18.Location = New System.Drawing.Point(112, 786)
        Me.Button18.Size = New System.Drawing.Size(98, 25)
        Me.Button18.Text = "色数"
        '
        'Button19
        '
        Me.Button19.Name = "Button19"
        Me.Button19.Location = New System.Drawing.Point(214, 786)
        Me.Button19.Size = New System.Drawing.Size(98, 25)
        Me.Button19.Text = "クリア"
        '
        'Button20
        '
        Me.Button20.Name = "Button20"
        Me.Button20.Location = New System.Drawing.Point(316, 786)
        Me.Button20.Size = New System.Drawing.Size(96, 25)
        Me.Button20.Text = "保存"
        '
        'Button29
        '
        Me.Button29.Name = "Button29"
        Me.Button29.Location = New System.Drawing.Point(10, 20)
        Me.Button29.Size = New System.Drawing.Size(210, 25)
        Me.Button29.Text = "サムネイル展開BMPを開く"
        '
        'Button23
        '
        Me.Button23.Name = "Button23"
        Me.Button23.Location = New System.Drawing.Point(10, 48)
        Me.Button23.Size = New System.Drawing.Size(210, 25)
        Me.Button23.Text = "サムネイル展開を保存"
        '
        'Button24
        '
        Me.Button24.Name = "Button24"
        Me.Button24.Location = New System.Drawing.Point(10, 76)
        Me.Button24.Size = New System.Drawing.Size(210, 25)
        Me.Button24.Text = "サムネイル展開の色数"
        '
        'Button30
        '
        Me.Button30.Name = "Button30"
        Me.Button30.Location = New System.Drawing.Point(10, 104)
        Me.Button30.Size = New System.Drawing.Size(210, 25)
        Me.Button30.Text = "サムネイルPNGを開く"
        '
        'PictureBox6
        '
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Location = New System.Drawing.Point(228, 20)
        Me.PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox6.Size = New System.Drawing.Size(66, 66)
        '
        'Label18
        '
        Me.Label18.Name = "Label18"
        Me.Label18.Location = New System.Drawing.Point(300, 22)
        Me.Label18.AutoSize = True
        Me.Label18.Text = "幅"
        '
        'Label15
        '
        Me.Label15.Name = "Label15"
        Me.Label15.Location = New System.Drawing.Point(326, 22)
        Me.Label15.Size = New System.Drawing.Size(40, 18)
        '
        'Label19
        '
        Me.Label19.Name = "Label19"
        Me.Label19.Location = New System.Drawing.Point(300, 46)
        Me.Label19.AutoSize = True
        Me.Label19.Text = "高さ"
        '
        'Label16
        '
        Me.Label16.Name = "Label16"
        Me.Label16.Location = New System.Drawing.Point(326, 46)
        Me.Label16.Size = New System.Drawing.Size(40, 18)
        '
        'Button31
        '
        Me.Button31.Name = "Button31"
        Me.Button31.Location = New System.Drawing.Point(228, 92)
        Me.Button31.Size = New System.Drawing.Size(134, 25)
        Me.Button31.Text = "ブロックを探す"
        '
        'Label21
        '
        Me.Label21.Name = "Label21"
        Me.Label21.Location = New System.Drawing.Point(228, 120)
        Me.Label21.Size = New System.Drawing.Size(134, 18)
        '
        'TextBox2
        '
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Location = New System.Drawing.Point(876, 156)
        Me.TextBox2.Multiline = True
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox2.Size = New System.Drawing.Size(370, 600)
        '
        'Button3
        '
        Me.Button3.Name = "Button3"
        Me.Button3.Location = New System.Drawing.Point(876, 764)
        Me.Button3.Size = New System.Drawing.Size(120, 25)
        Me.Button3.Text = "ログをクリア"
        '
        'Button33
        '
        Me.Button33.Name = "Button33"
        Me.Button33.Location = New System.Drawing.Point(1000, 764)
        Me.Button33.Size = New System.Drawing.Size(120, 25)
        Me.Button33.Text = "ログをコピー"
        '
        'Button34
        '
        Me.Button34.Name = "Button34"
        Me.Button34.Location = New System.Drawing.Point(876, 796)
        Me.Button34.Size = New System.Drawing.Size(120, 25)
        Me.Button34.Text = "設定を保存"
        '
        'Button25
        '
        Me.Button25.Name = "Button25"
        Me.Button25.Location = New System.Drawing.Point(1000, 796)
        Me.Button25.Size = New System.Drawing.Size(120, 25)
        Me.Button25.Text = "メモリ情報"
        '
        'Button35
        '
        Me.Button35.Name = "Button35"
        Me.Button35.Location = New System.Drawing.Point(1126, 796)
        Me.Button35.Size = New System.Drawing.Size(120, 25)
        Me.Button35.Text = "終了"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Location = New System.Drawing.Point(1126, 768)
        Me.LinkLabel1.Size = New System.Drawing.Size(120, 18)
        Me.LinkLabel1.Text = "バージョン情報"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.Button12)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TextBox5)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown3)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown4)
        Me.GroupBox1.Controls.Add(Me.CheckBox3)
        Me.GroupBox1.Controls.Add(Me.CheckBox5)
        Me.GroupBox1.Controls.Add(Me.CheckBox7)
        Me.GroupBox1.Controls.Add(Me.CheckBox9)
        Me.GroupBox1.Controls.Add(Me.CheckBox8)
        Me.GroupBox1.Controls.Add(Me.CheckBox6)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.CheckBox11)
        Me.GroupBox1.Controls.Add(Me.PictureBox2)
        Me.GroupBox1.Controls.Add(Me.TrackBar1)
        Me.GroupBox1.Controls.Add(Me.Button7)
        Me.GroupBox1.Controls.Add(Me.Button8)
        Me.GroupBox1.Controls.Add(Me.Button9)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.Button6)
        Me.GroupBox1.Controls.Add(Me.Button26)
        Me.GroupBox1.Controls.Add(Me.Button10)
        Me.GroupBox1.Controls.Add(Me.Button21)
        Me.GroupBox1.Controls.Add(Me.Button5)
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.TextBox4)
        Me.GroupBox2.Controls.Add(Me.Button14)
        Me.GroupBox2.Controls.Add(Me.Button13)
        Me.GroupBox2.Controls.Add(Me.PictureBox5)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown5)
        Me.GroupBox2.Controls.Add(Me.Button27)
        Me.GroupBox2.Controls.Add(Me.Button11)
        Me.GroupBox2.Controls.Add(Me.Button16)
        Me.GroupBox2.Controls.Add(Me.Button22)
        Me.GroupBox2.Controls.Add(Me.Button28)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown6)
        Me.GroupBox2.Controls.Add(Me.CheckBox1)
        Me.GroupBox2.Controls.Add(Me.CheckBox4)
        Me.GroupBox2.Controls.Add(Me.CheckBox13)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.RadioButton2)
        Me.GroupBox2.Controls.Add(Me.CheckBox12)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown7)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown9)
        Me.GroupBox2.Controls.Add(Me.Label44)
        Me.GroupBox2.Controls.Add(Me.Label46)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown10)
        Me.GroupBox2.Controls.Add(Me.Label45)
        Me.GroupBox2.Controls.Add(Me.Label47)
        Me.GroupBox2.Controls.Add(Me.Label51)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.Label41)
        Me.GroupBox2.Controls.Add(Me.Button15)
        Me.GroupBox2.Controls.Add(Me.CheckBox10)
        Me.GroupBox2.Controls.Add(Me.PictureBox3)
        Me.GroupBox2.Controls.Add(Me.Button17)
        Me.GroupBox2.Controls.Add(Me.Button18)
        Me.GroupBox2.Controls.Add(Me.Button19)
        Me.GroupBox2.Controls.Add(Me.Button20)
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button29)
        Me.GroupBox3.Controls.Add(Me.Button23)
        Me.GroupBox3.Controls.Add(Me.Button24)
        Me.GroupBox3.Controls.Add(Me.Button30)
        Me.GroupBox3.Controls.Add(Me.PictureBox6)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Button31)
        Me.GroupBox3.Controls.Add(Me.Label21)
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "BMP (*.BMP)|*.bmp|All files (*.*)|*.*"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(1254, 842)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button33)
        Me.Controls.Add(Me.Button34)
        Me.Controls.Add(Me.Button25)
        Me.Controls.Add(Me.Button35)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Name = "Form1"
        Me.Text = "写真で絵画"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button26 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Button27 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button28 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents Button29 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents Button24 As System.Windows.Forms.Button
    Friend WithEvents Button30 As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button33 As System.Windows.Forms.Button
    Friend WithEvents Button34 As System.Windows.Forms.Button
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents Button35 As System.Windows.Forms.Button
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
