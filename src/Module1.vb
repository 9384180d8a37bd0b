' Application-wide constants and stand-alone helpers: clipboard copying with error reporting,
' recursive file listing, RGB distance, grayscale conversion and thumbnail scaling. None of the
' helpers keeps state between calls.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO

Module Module1

    Public ApplicationName As String = "写真で絵画α版"
    Public ApplicationVersion As String = "0.05"
    Public ApplicationCopyRight As String = "Copyright(C)2008 Example Works"
    Public ApplicationPath As String = ""
    Public ApplicationIniFileName As String = "pic_art.ini"
    Public ApplicationIniValue As New Hashtable


    ''' <summary>
    ''' Shows the exception message and returns False instead of throwing; flag is passed to
    ''' SetDataObject as its copy argument, so True keeps the data after the application exits.
    ''' </summary>
    Public Function send_clipboard(ByVal data As DataObject, Optional ByVal flag As Boolean = False) As Boolean
        Dim ret As Boolean = True
        Try
            'クリップボードにコピー 
            System.Windows.Forms.Clipboard.SetDataObject(data, flag)
        Catch ex As Exception
            ret = False
            MessageBox.Show(ex.Message, ApplicationName)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Lists files matching pattern in path, sorted within each directory. When flag is set, each
    ''' subdirectory's list is appended afterwards, so the result is grouped by directory rather
    ''' than sorted as a whole. Returns Nothing when no file matches anywhere.
    ''' </summary>
    Public Function get_fname_from_path(ByVal path As String, ByVal pattern As String, ByVal flag As Boolean) As String()
        Dim seq As Integer = 0
        Dim unit_size As Integer = 10000
        ' Starts with 10001 slots and grows by 1000 whenever seq reaches unit_size, then is
        ' trimmed to the exact count.
        Dim ret(unit_size) As String

        Dim name As String
        Dim ret2() As String
        For Each name In Directory.GetFiles(path, pattern)
            '必要な間のサイズを動的に確保
            If seq >= unit_size Then
                unit_size += 1000
                ReDim Preserve ret(unit_size)
            End If

            '取得したファイル名を登録
            ret(seq) = name

            seq += 1
        Next

        If seq > 0 Then
            ReDim Preserve ret(seq - 1)
            Array.Sort(ret)
        Else
            ret = Nothing
        End If

        'サブディレクトリを検索
        If flag Then
            For Each dir2 As String In Directory.GetDirectories(path)
                ret2 = get_fname_from_path(dir2, pattern, flag)
                If Not ret2 Is Nothing Then
                    If ret2.Length > 0 Then
                        Dim tmp_len As Integer

                        If ret Is Nothing Then
                            tmp_len = 0
                        Else
                            tmp_len = ret.Length
                        End If

                        ' ReDim Preserve also works when ret is Nothing, giving an array of just
                        ' the subdirectory's files.
                        ReDim Preserve ret(tmp_len - 1 + ret2.Length)
                        Array.Copy(ret2, 0, ret, tmp_len, ret2.Length)
                    End If
                End If
            Next
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Euclidean distance in RGB space. CInt keeps the Byte subtraction from going below zero, and
    ''' the Double result is rounded on return, so black to white gives 441.67, returned as 442.
    ''' </summary>
    Public Function get_distance(ByVal c0 As Color, ByVal c1 As Color) As Integer
        Dim r, g, b As Double
        r = Math.Pow(CInt(c0.R) - c1.R, 2)
        g = Math.Pow(CInt(c0.G) - c1.G, 2)
        b = Math.Pow(CInt(c0.B) - c1.B, 2)
        Return Math.Sqrt(r + g + b)
    End Function


    'グレースケールカラー（白黒256色）に変換する関数()
    '   Parameter : 変換するカラーコード
    '   Return    : 変換結果のカラーコード
    Public Function rgb2gray(ByVal c As Color) As Color
        Dim r, g, b, gray_c As Integer
        r = c.R
        g = c.G
        b = c.B
        ' The weights sum to 256, so the result stays within 0 to 255; pure red gives Int(19635 /
        ' 256) = 76.
        gray_c = Int((r * 77 + g * 151 + b * 28) / 256)
        Return Color.FromArgb(gray_c, gray_c, gray_c)

    End Function

    ''' <summary>
    ''' With keep_aspect, the longer side becomes thumb_size and the other side is scaled and
    ''' rounded, so 800x600 at 100 gives 100x75; without it, the image is squeezed to a square.
    ''' Nearest-neighbour interpolation copies source pixels instead of blending them, and the
    ''' caller owns the returned bitmap.
    ''' </summary>
    Public Function get_thumbnail_image(ByVal orig As Image, ByVal thumb_size As Integer, Optional ByVal keep_aspect As Boolean = False) As Image
        Dim w, h As Integer
        Dim bmp As Bitmap
        Dim g As Graphics
        If keep_aspect Then
            '幅と高さの大きい方がthumb_sizeに等しくなるようにする
            If orig.Width > orig.Height Then
                w = thumb_size
                h = orig.Height / orig.Width * w
            Else
                h = thumb_size
                w = orig.Width / orig.Height * h
            End If
        Else
            '幅と高さをthumb_sizeと同じ大きさにする(縦横比は考慮しない)
            w = thumb_size
            h = thumb_size
        End If

        bmp = New Bitmap(w, h)
        g = Graphics.FromImage(bmp)
        Try
            '補間方法として最近傍補間を指定する
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            '画像を縮小して描画する
            g.DrawImage(orig, 0, 0, w, h)
        Finally
            If Not (g Is Nothing) Then
                g.Dispose()
            End If
        End Try

        Return bmp
    End Function

End Module
