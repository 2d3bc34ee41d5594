' Shows an image, taken from the first command-line argument or from the first file dropped on the
' form or picture box, as a preview in PictureBox1. It also sends a fitted copy of the image to a
' borderless ViewerForm that covers the second entry of Screen.AllScreens, or the primary screen
' when there is only one. Load and HandleImageDrop both pick that screen the same way and ask
' User32 and Shcore for its effective DPI, falling back to 96. The text boxes show the screen's
' size, the size multiplied by the scale, whether the screen is primary, and the scale percentage.
' The viewer lives in a field, so successive drops reuse one window.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Public Class Form1
    ''' <summary>
    ''' Created by HandleImageDrop only when missing or disposed; a viewer shown with Show and then
    ''' closed is disposed, so the next drop builds a fresh one.
    ''' </summary>
    Private viewer As ViewerForm ' ビュワーフォーム
    ' DPI情報取得用API宣言
    <DllImport("Shcore.dll")>
    Private Shared Function GetDpiForMonitor(hmonitor As IntPtr, dpiType As Integer, ByRef dpiX As UInteger, ByRef dpiY As UInteger) As Integer
    End Function
    ''' <summary>
    ''' Requests the effective DPI, so dividing it by 96 gives the display scale factor.
    ''' </summary>
    Private Const MDT_EFFECTIVE_DPI As Integer = 0
    ''' <summary>
    ''' Makes MonitorFromPoint return the nearest monitor instead of a null handle when the point
    ''' lies on none.
    ''' </summary>
    Private Const MONITOR_DEFAULTTONEAREST As UInteger = 2
    <DllImport("User32.dll")>
    Private Shared Function MonitorFromPoint(pt As Point, dwFlags As UInteger) As IntPtr
    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' PictureBox1の設定(ドラッグドロップ、背景色)
        PictureBox1.AllowDrop = True
        PictureBox1.BackColor = Color.LightGray
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom

        ' コマンドライン引数に画像ファイルがあれば自動的に HandleImageDrop に渡し、表示
        Dim args As String() = Environment.GetCommandLineArgs()
        If args.Length > 1 Then
            ' args(0) is the executable path, so only the second element is tried, and any further
            ' arguments are ignored.
            Dim imgPath As String = args(1)
            If File.Exists(imgPath) Then
                ' This runs before the text boxes are filled below, so Load's texts replace the
                ' ones HandleImageDrop writes to TextBox1 to TextBox3.
                HandleImageDrop(imgPath)
            End If
        End If

        ' フォーム上の任意の場所からもドロップできるようにする
        Me.AllowDrop = True
        ' Drops on PictureBox1 go through its own handlers; these cover the rest of the form.
        AddHandler Me.DragEnter, AddressOf Form1_DragEnter
        AddHandler Me.DragDrop, AddressOf Form1_DragDrop

        Dim screens() As Screen = Screen.AllScreens
        ' HandleImageDrop repeats this same choice, so these figures describe the screen the
        ' viewer is placed on.
        Dim targetScreen As Screen = If(screens.Length >= 2, screens(1), Screen.PrimaryScreen)
        Dim bounds As Rectangle = targetScreen.Bounds

        ' 画面上の点を使って該当モニターからDPI取得
        Dim hMon As IntPtr = MonitorFromPoint(New Point(bounds.Left + 1, bounds.Top + 1), MONITOR_DEFAULTTONEAREST)
        Dim dpiX As UInteger, dpiY As UInteger
        ' Zero means success; any other result uses 96, which makes both scales exactly 1.
        If GetDpiForMonitor(hMon, MDT_EFFECTIVE_DPI, dpiX, dpiY) <> 0 Then
            dpiX = 96
            dpiY = 96
        End If

        ' Worked example: at 144 DPI the scale is 1.5, so 1280×720 bounds give 1920×1080 and
        ' TextBox4 shows 150%.
        Dim scaleX As Single = dpiX / 96.0F
        Dim scaleY As Single = dpiY / 96.0F
        Dim physicalW As Integer = CInt(bounds.Width * scaleX)
        Dim physicalH As Integer = CInt(bounds.Height * scaleY)

        ' UI にセット
        TextBox1.Text = $"論理サイズ: {bounds.Width}×{bounds.Height}"
        TextBox2.Text = $"物理サイズ: {physicalW}×{physicalH}"
        TextBox3.Text = If(targetScreen.Primary, "プライマリ", "セカンダリ")
        ' Only the horizontal scale feeds the percentage.
        TextBox4.Text = $"{CInt(scaleX * 100)}%"
    End Sub

    Private Sub Form1_DragEnter(sender As Object, e As DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Without Copy the effect stays None and no DragDrop is raised, so non-file data is
            ' refused.
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    Private Sub Form1_DragDrop(sender As Object, e As DragEventArgs)
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        ' When several files are dropped, only the first is used.
        If files.Length > 0 Then HandleImageDrop(files(0))
    End Sub

    Private Sub PictureBox1_DragEnter(sender As Object, e As DragEventArgs) Handles PictureBox1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub PictureBox1_DragDrop(sender As Object, e As DragEventArgs) Handles PictureBox1.DragDrop
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        If files.Length > 0 Then
            HandleImageDrop(files(0))
        End If
    End Sub

    Private Sub HandleImageDrop(imagePath As String)
        ' A file that Image.FromFile cannot read as an image, or a folder, is ignored before the
        ' viewer is created or touched. The image it replaces is disposed, which releases its file.
        Dim previousImage As Image = PictureBox1.Image
        Try
            PictureBox1.Image = Image.FromFile(imagePath)
        Catch ex As OutOfMemoryException
            Return
        Catch ex As FileNotFoundException
            Return
        End Try
        previousImage?.Dispose()

        ' Screen and DPI are looked up again on each drop, so monitors added or removed since
        ' startup are followed.
        Dim screens() As Screen = Screen.AllScreens
        Dim targetScreen As Screen = If(screens.Length >= 2, screens(1), Screen.PrimaryScreen)
        Dim bounds As Rectangle = targetScreen.Bounds

        Dim dpiX As UInteger, dpiY As UInteger
        Dim hMonForDrop As IntPtr = MonitorFromPoint(New Point(bounds.Left + 1, bounds.Top + 1), MONITOR_DEFAULTTONEAREST)
        If GetDpiForMonitor(hMonForDrop, MDT_EFFECTIVE_DPI, dpiX, dpiY) <> 0 Then
            dpiX = 96
            dpiY = 96
        End If

        Dim scaleX As Single = dpiX / 96.0F
        Dim scaleY As Single = dpiY / 96.0F
        Dim physicalW As Integer = CInt(bounds.Width * scaleX)
        Dim physicalH As Integer = CInt(bounds.Height * scaleY)

        ' A new viewer is given the full bounds of the target screen; DoEvents lets it process
        ' pending messages so its panel is laid out before LoadImageFromBitmap measures the panel.
        If viewer Is Nothing OrElse viewer.IsDisposed Then
            viewer = New ViewerForm()
            viewer.StartPosition = FormStartPosition.Manual
            viewer.Location = bounds.Location
            viewer.Size = New Size(bounds.Width, bounds.Height)
            viewer.Show()
            Application.DoEvents()
        End If

        ' An existing viewer keeps its current position and size, so a window dragged elsewhere
        ' stays there.
        If Not viewer.Visible Then viewer.Show()
        viewer.BringToFront()

        TextBox1.Text = $"スクリーン: {bounds.Width}×{bounds.Height}"
        TextBox2.Text = $"物理サイズ: {physicalW}×{physicalH}"
        TextBox3.Text = If(targetScreen.Primary, "プライマリ", "セカンダリ")

        ' The viewer is borderless, so its outer size is the area the image must fit. The bitmap
        ' is handed over and the viewer disposes it when the next image replaces it.
        Dim bmp As Bitmap = LoadAndResizeImage(imagePath, viewer.Width, viewer.Height)
        viewer.LoadImageFromBitmap(bmp)
        ' Hidden after the first image reaches the viewer and never shown again here.
        Label3.Visible = False
    End Sub

    Private Function LoadAndResizeImage(path As String, maxWidth As Integer, maxHeight As Integer) As Bitmap
        Using original As Image = Image.FromFile(path)
            ' The smaller ratio fits the whole image and keeps its shape, enlarging small images
            ' too: 4000×3000 into 1920×1080 gives 0.36, so 1440×1080; 800×600 gives 1.8, also
            ' 1440×1080.
            Dim ratio As Double = Math.Min(maxWidth / original.Width, maxHeight / original.Height)
            Dim newW As Integer = CInt(original.Width * ratio)
            Dim newH As Integer = CInt(original.Height * ratio)
            Dim resized As New Bitmap(newW, newH)
            Using g As Graphics = Graphics.FromImage(resized)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                ' The bitmap is exactly the scaled size, so black shows only through transparent
                ' parts of the source.
                g.Clear(Color.Black)
                g.DrawImage(original, 0, 0, newW, newH)
            End Using
            ' Leaving the Using block disposes the original, while the returned bitmap belongs to
            ' the caller.
            Return resized
        End Using
    End Function

    ''' <summary>
    ''' End stops the whole application at once, viewer included, without raising the forms' closing
    ''' events.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        End
    End Sub
End Class
