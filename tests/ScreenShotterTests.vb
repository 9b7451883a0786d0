Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Runs the built program as its users do, with mono, on a form that each test shows at a known
''' place and keeps pumping on its own thread, then reads the written image back.
''' </summary>
Public Class ScreenShotterTests
    Implements IDisposable

    Private Shared ReadOnly Exe As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "src", "bin", "Debug", "net48", "ScreenShotter.exe"))
    Private Shared ReadOnly FormColor As Color = Color.FromArgb(200, 30, 60)
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private form As Form
    ' The form's client area in screen coordinates, and the form's outer rectangle.
    Private client, bounds As Rectangle

    Public Sub New()
        Dim shown As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 form = New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 120), .ClientSize = New Size(300, 200), .BackColor = FormColor}
                                 AddHandler form.Shown, Sub()
                                                            client = form.RectangleToScreen(form.ClientRectangle)
                                                            bounds = form.Bounds
                                                            shown.Set()
                                                        End Sub
                                 Application.Run(form)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        shown.WaitOne()
        Thread.Sleep(500)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Invoke(New Action(AddressOf form.Close))
    End Sub

    ''' <summary>
    ''' Runs the program and gives the lines it printed.
    ''' </summary>
    Private Function Run(ParamArray args As String()) As String()
        Dim start As New ProcessStartInfo("mono", """" & Exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(start)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ''' <summary>
    ''' Asserts that the centre and the corners of an area of the image are the form's colour,
    ''' each channel within tolerance.
    ''' </summary>
    Private Shared Sub AssertFormColour(img As Bitmap, area As Rectangle, tolerance As Integer)
        For Each p As Point In {New Point(area.X + area.Width \ 2, area.Y + area.Height \ 2), area.Location, New Point(area.Right - 1, area.Bottom - 1)}
            Dim c As Color = img.GetPixel(p.X, p.Y)
            Assert.True(Math.Abs(CInt(c.R) - FormColor.R) <= tolerance AndAlso Math.Abs(CInt(c.G) - FormColor.G) <= tolerance AndAlso Math.Abs(CInt(c.B) - FormColor.B) <= tolerance, $"pixel {p} is {c}")
        Next
    End Sub

    <Fact>
    Public Sub DesktopAsPngIntoNewFolder()
        Dim file As String = Path.Combine(dir, "new", "desktop.png")
        Dim output As String() = Run("-S", "-PNG", file)
        Assert.Equal("1", output.Last())
        Using img As New Bitmap(file)
            Assert.Equal(Screen.PrimaryScreen.Bounds.Size, img.Size)
            AssertFormColour(img, client, 0)
        End Using
    End Sub

    <Fact>
    Public Sub RectangleAsJpegWithQuality()
        Dim file As String = Path.Combine(dir, "area.jpg")
        Dim output As String() = Run("-R", "-JPG", "90", $"{client.X + 20},{client.Y + 30},100,50", file)
        Assert.Equal("1", output.Last())
        Using img As New Bitmap(file)
            Assert.Equal(New Size(100, 50), img.Size)
            AssertFormColour(img, New Rectangle(0, 0, 100, 50), 12)
        End Using
    End Sub

    ''' <summary>
    ''' Captures the form by its handle, then checks that the image is the window's size and shows
    ''' the form's client area where it lies in the window.
    ''' </summary>
    Private Sub AssertWindowCapture()
        Dim file As String = Path.Combine(dir, "window.bmp")
        Dim output As String() = Run("-W", "-BMP", form.Handle.ToString(), file)
        Assert.Equal("1", output.Last())
        Using img As New Bitmap(file)
            Assert.Equal(bounds.Size, img.Size)
            AssertFormColour(img, New Rectangle(client.X - bounds.X, client.Y - bounds.Y, client.Width, client.Height), 0)
        End Using
    End Sub

    <Fact>
    Public Sub WindowByHandle()
        AssertWindowCapture()
    End Sub

    <DllImport("libX11")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function

    <DllImport("libX11")>
    Private Shared Function XUnmapWindow(display As IntPtr, window As IntPtr) As Integer
    End Function

    <DllImport("libX11")>
    Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    <Fact>
    Public Sub UnmappedWindowIsRestored()
        ' Unmapped through X, as Form.Hide would also make Mono stop painting the form.
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        XUnmapWindow(display, form.Handle)
        XCloseDisplay(display)
        AssertWindowCapture()
    End Sub

    <Fact>
    Public Sub JpegOfNoWindowPrintsTheErrorAndWritesNothing()
        Dim file As String = Path.Combine(dir, "none.jpg")
        Dim output As String() = Run("-W", "-JPG", "12345", "80", file)
        Assert.Single(output)
        Assert.NotEqual("1", output(0))
        Assert.False(System.IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub TooFewArgumentsPrintTheUsage()
        For Each args As String() In New String()() {New String() {}, New String() {"-R", "-JPG", "80", "0,0,10,10"}}
            Dim output As String() = Run(args)
            Assert.Single(output)
            Assert.StartsWith("Usage:", output(0))
        Next
    End Sub
End Class
