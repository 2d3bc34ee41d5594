Imports System.Reflection
Imports System.Text.RegularExpressions
Imports DropViewer

''' <summary>
''' One test a job, through the real Form1 and ViewerForm on the X display. Events are raised
''' through the controls' own On… methods, so the handlers run as they do for real input.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts with a fresh Form1 shown by the constructor and ends with every open form
    ''' disposed, so no viewer carries over into the next test. A test feeds drops or mouse input
    ''' through Raise, finds the one ViewerForm through Viewer, and checks what is really drawn by
    ''' reading screen pixels. PumpUntil keeps messages flowing until the fade has painted the
    ''' expected colour. TargetScreen gives the screen the assertions expect: the second screen when
    ''' there is one, else the primary.
    ''' </summary>
    Private ReadOnly form As New Form1()

    Public Sub New()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the forms first, because disposing a form removes it from
        ' Application.OpenForms while the loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

    Private Shared Function TargetScreen() As Screen
        Dim screens() As Screen = Screen.AllScreens
        Return If(screens.Length >= 2, screens(1), Screen.PrimaryScreen)
    End Function

    Private Shared Sub Raise(target As Control, eventName As String, e As EventArgs)
        ' The protected On method is looked up on Control, so "DragDrop" calls OnDragDrop on a
        ' Form or a PictureBox alike and fires the handlers attached to target.
        GetType(Control).GetMethod("On" & eventName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    Private Shared Function Drag(data As Object, format As String) As DragEventArgs
        ' The effect starts as None, so a DragEnter handler that refuses the data leaves it
        ' unchanged, which J2 checks.
        Return New DragEventArgs(New DataObject(format, data), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
    End Function

    Private Shared Function ImageFile(color As Color, width As Integer, height As Integer) As String
        ' The name depends only on colour and size, so a repeated call overwrites and reuses the
        ' same file.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), $"dropviewer-{color.Name}-{width}x{height}.png")
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
            bmp.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return path
    End Function

    Private Shared Sub Drop(target As Control, ParamArray paths() As String)
        Raise(target, "DragDrop", Drag(paths, DataFormats.FileDrop))
    End Sub

    Private Shared Function Viewer() As ViewerForm
        ' Gives Nothing while no viewer is open and throws if two are open, so a drop that opened
        ' a second viewer also fails the test.
        Return Application.OpenForms.OfType(Of ViewerForm)().SingleOrDefault()
    End Function

    ''' <summary>Pumps messages until the condition holds, for ten seconds at most.</summary>
    Private Shared Function PumpUntil(condition As Func(Of Boolean)) As Boolean
        ' On timeout it returns False, so a missing colour fails the assertion instead of hanging
        ' the run.
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        Do Until condition()
            If DateTime.Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Private Shared Function ScreenPixel(p As Point) As Color
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(p, Point.Empty, New Size(1, 1))
            Return bmp.GetPixel(0, 0)
        End Using
    End Function

    Private Shared Function ShowsOnScreen(p As Point, color As Color) As Boolean
        ' Colours are compared by ToArgb, because a named colour such as Color.Red is not Equal to
        ' the same ARGB value read from a pixel.
        Return PumpUntil(Function() ScreenPixel(p).ToArgb() = color.ToArgb())
    End Function

    Private Shared Function Center(r As Rectangle) As Point
        Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
    End Function

    <Fact>
    Public Sub J1_LoadShowsTargetScreenSizeAndScaling()
        Dim xdpyinfo As New Diagnostics.ProcessStartInfo("xdpyinfo") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' The first number after "resolution:" is taken. At 144 dpi the scale is 1.5, so a
        ' 1920-wide screen should read 2880 physical and "150%".
        Dim dpi As Integer = CInt(Regex.Match(Diagnostics.Process.Start(xdpyinfo).StandardOutput.ReadToEnd(), "resolution:\s+(\d+)x").Groups(1).Value)
        Dim bounds As Rectangle = TargetScreen().Bounds

        Assert.Equal(If(TargetScreen().Primary, "プライマリ", "セカンダリ"), form.TextBox3.Text)
        Assert.Equal($"論理サイズ: {bounds.Width}×{bounds.Height}", form.TextBox1.Text)
        Assert.Equal($"物理サイズ: {CInt(bounds.Width * (dpi / 96.0F))}×{CInt(bounds.Height * (dpi / 96.0F))}", form.TextBox2.Text)
        Assert.Equal($"{CInt(dpi / 96.0F * 100)}%", form.TextBox4.Text)
    End Sub

    <Fact>
    Public Sub J2_DropOnPictureBoxShowsFirstFileFittedInViewer()
        Dim refused As DragEventArgs = Drag("text", DataFormats.Text)
        Raise(form.PictureBox1, "DragEnter", refused)
        Assert.Equal(DragDropEffects.None, refused.Effect)
        ' A file that is not an image, or a folder, is ignored.
        Drop(form.PictureBox1, IO.Path.GetTempFileName())
        Drop(form.PictureBox1, IO.Path.GetTempPath())
        Assert.Null(Viewer())

        ' Both images are dropped, and the red PictureBox shows that only the first one is used.
        Drop(form.PictureBox1, ImageFile(Color.Red, 200, 50), ImageFile(Color.Blue, 50, 50))

        Assert.Equal(Color.Red.ToArgb(), CType(form.PictureBox1.Image, Bitmap).GetPixel(0, 0).ToArgb())
        Assert.False(form.Label3.Visible)
        Assert.True(Viewer().Visible)
        Assert.Equal(TargetScreen().Bounds, Viewer().Bounds)
        ' A 4:1 image fills the viewer's width and leaves black above and below.
        Dim area As Rectangle = Viewer().Bounds
        Assert.True(ShowsOnScreen(Center(area), Color.Red))
        ' On a 1920×1080 screen the 200×50 image is drawn 1920×480 at y 300, so the pixel 5 px
        ' below the top edge stays black.
        Assert.Equal(Color.Black.ToArgb(), ScreenPixel(New Point(Center(area).X, area.Y + 5)).ToArgb())
    End Sub

    <Fact>
    Public Sub J3_DropOnFormShowsImage()
        Dim accepted As DragEventArgs = Drag({ImageFile(Color.Red, 50, 50)}, DataFormats.FileDrop)
        Raise(form, "DragEnter", accepted)
        Assert.Equal(DragDropEffects.Copy, accepted.Effect)

        Raise(form, "DragDrop", accepted)

        Assert.NotNull(form.PictureBox1.Image)
        Assert.False(form.Label3.Visible)
        Assert.True(ShowsOnScreen(Center(Viewer().Bounds), Color.Red))
    End Sub

    <Fact>
    Public Sub J5_SecondImageReplacesFirstOnceFadeEnds()
        Drop(form.PictureBox1, ImageFile(Color.Red, 50, 50))
        Dim first As ViewerForm = Viewer()
        Assert.True(ShowsOnScreen(Center(first.Bounds), Color.Red))

        Drop(form.PictureBox1, ImageFile(Color.Blue, 50, 50))

        Assert.Same(first, Viewer())
        ' The fade lasts one second, so blue shows well within PumpUntil's ten seconds.
        Assert.True(ShowsOnScreen(Center(first.Bounds), Color.Blue))
    End Sub

    <Fact>
    Public Sub J6_LeftClickClosesViewerAndNextDropBuildsNew()
        Dim image As String = ImageFile(Color.Red, 50, 50)
        Drop(form.PictureBox1, image)
        Dim first As ViewerForm = Viewer()

        Raise(first.Controls.OfType(Of BufferedPanel)().Single(), "MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        Assert.True(first.IsDisposed)

        Drop(form.PictureBox1, image)
        Assert.NotSame(first, Viewer())
        Assert.True(Viewer().Visible)
    End Sub

    <Fact>
    Public Sub J7_RightDragMovesViewerUntilRelease()
        Drop(form.PictureBox1, ImageFile(Color.Red, 50, 50))
        Dim panel As BufferedPanel = Viewer().Controls.OfType(Of BufferedPanel)().Single()

        Raise(panel, "MouseDown", New MouseEventArgs(MouseButtons.Right, 1, 100, 100, 0))
        ' Panel_MouseMove reads MousePosition rather than the event's point, so the cursor is
        ' moved for real. With the press at (100,100) and the cursor at (150,130), the form moves
        ' to (50,30).
        Cursor.Position = New Point(150, 130)
        Raise(panel, "MouseMove", New MouseEventArgs(MouseButtons.Right, 0, 50, 30, 0))
        Assert.Equal(New Point(50, 30), Viewer().Location)

        Raise(panel, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 50, 30, 0))
        Cursor.Position = New Point(300, 300)
        ' After MouseUp clears drag, further moves leave the location where it was.
        Raise(panel, "MouseMove", New MouseEventArgs(MouseButtons.None, 0, 250, 270, 0))
        Assert.Equal(New Point(50, 30), Viewer().Location)
    End Sub
End Class
