' Borderless black window that cross-fades from the previous image to a new one.
' LoadImageFromBitmap takes the caller's bitmap, keeps a clone of the current image as the old
' one, computes a centred fit rectangle and starts a fresh 10 ms timer. Each tick turns the
' elapsed time into an opacity and invalidates the double-buffered panel, whose Paint draws the
' old image at 1 − opacity and the new one at opacity. When the fade completes, the timer and the
' old bitmap are released. A left press on the panel closes the window, and a right-button drag
' moves it.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class ViewerForm
    ' フェード用
    Private fadeOldBitmap As Bitmap
    ''' <summary>
    ''' Owned by this form: the caller's bitmap is stored, not copied, and disposed when the next
    ''' image arrives.
    ''' </summary>
    Private fadeNewBitmap As Bitmap
    ''' <summary>
    ''' Runs from 0 to 1; Paint uses it as the new image's alpha and its complement for the old one.
    ''' </summary>
    Private fadeOpacity As Single = 0
    Private fadeStartTime As DateTime
    ''' <summary>
    ''' Milliseconds; opacity reaches 1 once this much time has passed, however many ticks have
    ''' fired.
    ''' </summary>
    Private fadeDuration As Integer = 1000
    Private fadeTimer As Timer
    ' 専用のダブルバッファード パネル
    Private fadePanel As BufferedPanel
    ' 各ビットマップの表示矩形を固定するための変数
    Private fadeOldRect As Rectangle
    ''' <summary>
    ''' Each rectangle is computed once, when its image arrives, and the old one is copied from the
    ''' new, so an image keeps its layout while it fades out.
    ''' </summary>
    Private fadeNewRect As Rectangle

    Public Sub New()
        ' --- フォーム固有の設定 ---
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = Color.Black
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False

        ' BufferedPanel のインスタンス生成（基底クラスの Double Buffer は強制有効）
        fadePanel = New BufferedPanel()
        fadePanel.Dock = DockStyle.Fill
        fadePanel.BackColor = Color.Black
        Me.Controls.Add(fadePanel)
        ' The panel fills the form, so all painting and mouse input arrive through these handlers.
        AddHandler fadePanel.Paint, AddressOf FadePanel_Paint
        AddHandler fadePanel.MouseDown, AddressOf Panel_MouseDown
        AddHandler fadePanel.MouseMove, AddressOf Panel_MouseMove
        AddHandler fadePanel.MouseUp, AddressOf Panel_MouseUp

        InitializeComponent()
    End Sub

    Public Sub LoadImageFromBitmap(newBitmap As Bitmap)
        ' フォームを再表示してフォーカスを戻す
        Me.Show()
        Application.DoEvents()

        ' 旧新情報の更新
        If fadeNewBitmap IsNot Nothing Then
            ' 既に前の旧画像があれば破棄してから新規クローンする
            If fadeOldBitmap IsNot Nothing Then
                fadeOldBitmap.Dispose()
            End If
            ' The clone is needed because fadeNewBitmap is disposed just below. Mid-fade, the
            ' image that was fading out is discarded, and the one fading in is drawn at full
            ' strength again because opacity restarts at 0.
            fadeOldBitmap = CType(fadeNewBitmap.Clone(), Bitmap)
            fadeOldRect = fadeNewRect
        Else
            ' With no previous image, the first one fades in over the black background.
            fadeOldBitmap = Nothing
            fadeOldRect = Rectangle.Empty
        End If

        If fadeNewBitmap IsNot Nothing Then
            fadeNewBitmap.Dispose()
        End If
        fadeNewBitmap = newBitmap
        ' 新画像の描画矩形を、パネルのクライアント領域に合わせて計算する
        fadeNewRect = GetZoomRect(fadeNewBitmap, fadePanel.ClientRectangle)

        ' フェード初期設定
        fadeOpacity = 0
        fadeStartTime = DateTime.Now
        ' The old timer is unhooked and disposed so only one timer drives the fade.
        If fadeTimer IsNot Nothing Then
            RemoveHandler fadeTimer.Tick, AddressOf FadeTimer_Tick
            fadeTimer.Dispose()
        End If
        fadeTimer = New Timer()
        fadeTimer.Interval = 10 ' タイマー間隔を短縮
        AddHandler fadeTimer.Tick, AddressOf FadeTimer_Tick
        fadeTimer.Start()
    End Sub

    Private Sub FadeTimer_Tick(sender As Object, e As EventArgs)
        Dim elapsed = (DateTime.Now - fadeStartTime).TotalMilliseconds
        ' Worked example: 250 ms elapsed gives 0.25, and Min clamps anything past 1000 ms to 1.
        fadeOpacity = CSng(Math.Min(elapsed / fadeDuration, 1.0))
        ' 描画更新はパネルに委譲
        fadePanel.Invalidate()

        ' Invalidate only queues a repaint, so by the time Paint runs the old bitmap is already
        ' gone and only the new image is drawn, at full opacity.
        If fadeOpacity >= 1.0 Then
            fadeTimer.Stop()
            fadeTimer.Dispose()
            fadeTimer = Nothing
            ' フェード完了後は背景画像や旧ビットマップを解放
            fadePanel.BackgroundImage = Nothing
            If fadeOldBitmap IsNot Nothing Then
                fadeOldBitmap.Dispose()
                fadeOldBitmap = Nothing
            End If
        End If
    End Sub

    ' 描画はパネルの Paint イベントで実行（背景は不要に）
    Private Sub FadePanel_Paint(sender As Object, e As PaintEventArgs)
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality

        ' 旧画像（あれば）を (1 - fadeOpacity) で描画
        If fadeOldBitmap IsNot Nothing Then
            DrawImageWithOpacity(e.Graphics, fadeOldBitmap, 1.0F - fadeOpacity, fadeOldRect)
        End If
        ' 新画像を fadeOpacity で描画
        If fadeNewBitmap IsNot Nothing Then
            DrawImageWithOpacity(e.Graphics, fadeNewBitmap, fadeOpacity, fadeNewRect)
        End If
    End Sub

    Private Sub DrawImageWithOpacity(g As Graphics, img As Image, opacity As Single, destRect As Rectangle)
        Using ia As New ImageAttributes()
            Dim cm As New ColorMatrix()
            ' Matrix33 scales the alpha channel while the rest stays identity, so colours are
            ' unchanged and 0.3 draws at 30% strength.
            cm.Matrix33 = opacity
            ia.SetColorMatrix(cm)
            ' The whole source image is scaled into destRect.
            g.DrawImage(img, destRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, ia)
        End Using
    End Sub

    ' 与えられた画像を、container（クライアント領域）内にアスペクト比を維持して配置する矩形を計算する
    Private Function GetZoomRect(img As Image, container As Rectangle) As Rectangle
        Dim imgRatio As Double = img.Width / img.Height
        Dim containerRatio As Double = container.Width / container.Height
        Dim drawWidth As Integer, drawHeight As Integer
        ' Worked example: 1440×1080 in a 1920×1080 panel gives 1.333 against 1.778, so the height
        ' fills at 1080, the width becomes 1440 and the offset is 240 on each side.
        If imgRatio > containerRatio Then
            drawWidth = container.Width
            drawHeight = CInt(drawWidth / imgRatio)
        Else
            drawHeight = container.Height
            drawWidth = CInt(drawHeight * imgRatio)
        End If
        ' Integer division centres the image; an odd leftover pixel falls on the right or bottom.
        Dim offsetX As Integer = (container.Width - drawWidth) \ 2
        Dim offsetY As Integer = (container.Height - drawHeight) \ 2
        Return New Rectangle(offsetX, offsetY, drawWidth, drawHeight)
    End Function


    Dim drag As Boolean = False
    Dim dragStart As Point
    Private Sub Panel_MouseMove(sender As Object, e As MouseEventArgs)
        If drag Then
            ' MousePosition is in screen coordinates, so subtracting the press point keeps the
            ' grabbed spot under the cursor.
            Dim p As Point = MousePosition
            Me.Location = New Point(p.X - dragStart.X, p.Y - dragStart.Y)
        End If
    End Sub

    Private Sub Panel_MouseUp(sender As Object, e As MouseEventArgs)
        drag = False
    End Sub
    Private Sub Panel_MouseDown(sender As Object, e As MouseEventArgs)
        ' Closing disposes this form, so Form1 builds a new viewer at the next drop.
        If e.Button = MouseButtons.Left Then Me.Close()
        ' A right press starts the drag. The panel fills the form, so the press point is the form's.
        If e.Button = MouseButtons.Right Then
            drag = True
            dragStart = e.Location
        End If
    End Sub
End Class

' フェード用に、DoubleBuffered を true に設定しつつ ControlStyles を必要に応じて設定する独自パネル
Public Class BufferedPanel
    Inherits Panel

    ''' <summary>
    ''' UserPaint with AllPaintingInWmPaint does all drawing in Paint with no separate background
    ''' erase, and OptimizedDoubleBuffer renders each fade frame off-screen before showing it;
    ''' UpdateStyles applies the changed styles.
    ''' </summary>
    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                    ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.UpdateStyles()
    End Sub
End Class
