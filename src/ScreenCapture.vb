Imports System.ComponentModel
Imports System.Drawing.Imaging

''' <summary>
''' Captures the desktop, one window or a screen rectangle and saves it to a file. The format switch
''' is "-JPG", "-GIF", "-BMP", "-PNG" or "-TIF", compared case-insensitively.
''' </summary>
Public Class ScreenCapture

    Public Sub CaptureWindowToFile(ByVal strFileName As String, ByVal hWnd As Integer, ByVal strImgFormat As String, Optional ByVal iQuality As Integer = 75)
        'Create a new bitmap.
        Dim bmpScreenshot As Bitmap

        Dim encParams As New Imaging.EncoderParameters(1)
        Dim format As ImageFormat
        Dim encInfo As ImageCodecInfo

        Select Case strImgFormat.ToUpper
            Case "-JPG"
                format = ImageFormat.Jpeg
                ' Jpeg image encoder
                Dim encQuality As Encoder = Encoder.Quality
                ' GDI+ reads JPEG quality as 0 to 100. A higher value keeps more detail and makes
                ' a larger file.
                Dim encParam As New Imaging.EncoderParameter(encQuality, iQuality) ' Save the image as a JPEG with the given quality level
                ' Only the JPEG case fills encInfo and encParams, so only the JPEG save below uses
                ' them.
                encInfo = ScreenCapture.GetEncoderInfo("image/jpeg")
                encParams.Param(0) = encParam
            Case "-GIF"
                format = ImageFormat.Gif
            Case "-BMP"
                format = ImageFormat.Bmp
            Case "-PNG"
                format = ImageFormat.Png
            Case "-TIF"
                format = ImageFormat.Tiff
        End Select

        ' A minimized window has nothing on screen to copy, so it is restored first.
        If User32.IsIconic(hWnd) = 1 Then
            User32.SendMessage(hWnd, User32.WM_SYSCOMMAND, User32.SC_RESTORE, 0)
        End If
        ' The pixels are read from the screen area the window covers. Bringing the window to the
        ' front keeps other windows out of the image.
        User32.SetForegroundWindow(hWnd)
        bmpScreenshot = CaptureWindow(hWnd)
        ' GetDirectoryName gives an empty string for a bare file name. In that case the file is
        ' saved to the current directory and no folder is created.
        Dim dirname As String = System.IO.Path.GetDirectoryName(strFileName)
        If dirname <> "" AndAlso System.IO.Directory.Exists(dirname) = False Then
            ' Any missing parent folders are created as well.
            Call System.IO.Directory.CreateDirectory(dirname)

        End If
        If format Is ImageFormat.Jpeg Then
            bmpScreenshot.Save(strFileName, encInfo, encParams)
        Else
            bmpScreenshot.Save(strFileName, format)
        End If
        bmpScreenshot.Dispose()

    End Sub
    Public Sub CaptureDesktopToFile(ByVal strFileName As String, ByVal strImgFormat As String, Optional ByVal iQuality As Integer = 75)
        Dim encParams As New Imaging.EncoderParameters(1)
        Dim bmpScreenshot As Image
        Dim format As ImageFormat
        Dim encInfo As ImageCodecInfo

        Select Case strImgFormat.ToUpper
            Case "-JPG"
                format = ImageFormat.Jpeg
                ' Jpeg image encoder
                Dim encQuality As Encoder = Encoder.Quality
                Dim encParam As New Imaging.EncoderParameter(encQuality, iQuality) ' Save the image as a JPEG with the given quality level
                encInfo = ScreenCapture.GetEncoderInfo("image/jpeg")
                encParams.Param(0) = encParam
            Case "-GIF"
                format = ImageFormat.Gif
            Case "-BMP"
                format = ImageFormat.Bmp
            Case "-PNG"
                format = ImageFormat.Png
            Case "-TIF"
                format = ImageFormat.Tiff
        End Select
        bmpScreenshot = CaptureDesktop()

        Dim dirname As String = System.IO.Path.GetDirectoryName(strFileName)
        If dirname <> "" AndAlso System.IO.Directory.Exists(dirname) = False Then
            Call System.IO.Directory.CreateDirectory(dirname)

        End If
        If format Is ImageFormat.Jpeg Then
            bmpScreenshot.Save(strFileName, encInfo, encParams)
        Else
            bmpScreenshot.Save(strFileName, format)
        End If
        bmpScreenshot.Dispose()

    End Sub
    Public Sub CaptureRectangleToFile(ByVal strFileName As String, ByVal strImgFormat As String, ByVal strDimensions As String, Optional ByVal iQuality As Integer = 75)
        Dim encParams As New Imaging.EncoderParameters(1)
        Dim bmpScreenshot As Bitmap
        Dim format As ImageFormat
        Dim encInfo As ImageCodecInfo
        Dim rectCapture As Rectangle

        Dim rectParts() As String

        Select Case strImgFormat.ToUpper
            Case "-JPG"
                format = ImageFormat.Jpeg
                ' Jpeg image encoder
                Dim encQuality As Encoder = Encoder.Quality
                Dim encParam As New Imaging.EncoderParameter(encQuality, iQuality) ' Save the image as a JPEG with the given quality level
                encInfo = ScreenCapture.GetEncoderInfo("image/jpeg")
                encParams.Param(0) = encParam
            Case "-GIF"
                format = ImageFormat.Gif
            Case "-BMP"
                format = ImageFormat.Bmp
            Case "-PNG"
                format = ImageFormat.Png
            Case "-TIF"
                format = ImageFormat.Tiff
        End Select
        ' Expects "x,y,width,height". For example, "10,20,300,200" is a 300 by 200 area whose
        ' top-left corner is at 10,20. Fewer than four parts throws, and each part is converted to
        ' Integer.
        rectParts = strDimensions.Split(",")
        rectCapture = New Rectangle(rectParts(0), rectParts(1), rectParts(2), rectParts(3))
        bmpScreenshot = CaptureRectangle(rectCapture)
        Dim dirname As String = System.IO.Path.GetDirectoryName(strFileName)
        If dirname <> "" AndAlso System.IO.Directory.Exists(dirname) = False Then
            Call System.IO.Directory.CreateDirectory(dirname)

        End If
        If format Is ImageFormat.Jpeg Then
            bmpScreenshot.Save(strFileName, encInfo, encParams)
        Else
            bmpScreenshot.Save(strFileName, format)
        End If
        bmpScreenshot.Dispose()
    End Sub

    ''' <summary>
    ''' Coordinates are relative to the top-left of the combined monitor area, not the primary
    ''' screen. With a monitor at -1280,0, screen point 0,0 is bitmap point 1280,0. A zero or
    ''' negative width or height makes the Bitmap constructor throw.
    ''' </summary>
    Public Function CaptureRectangle(ByVal rectCapture As Rectangle) As Bitmap
        Dim bmpCapture As Bitmap

        'create a bitmap of the full screen size and a bitmap the size
        'of the rectangle
        Dim bmpScreenshot As Bitmap = Me.CaptureDesktop
        bmpCapture = New Bitmap(rectCapture.Width, rectCapture.Height, bmpScreenshot.PixelFormat)
        'copy just the region of the captured screen specified
        Dim g As Graphics
        g = Graphics.FromImage(bmpCapture)

        Dim rectDestination As New Rectangle(0, 0, rectCapture.Width, rectCapture.Height)
        ' Copies the source area pixel for pixel to the new bitmap's origin.
        g.DrawImage(bmpScreenshot, rectDestination, rectCapture.X, rectCapture.Y, rectCapture.Width, rectCapture.Height, GraphicsUnit.Pixel)
        g.Dispose()
        bmpScreenshot.Dispose()

        Return bmpCapture
    End Function
    Public Function CaptureDesktop() As Bitmap

        ' Starting from an empty rectangle at 0,0 keeps the origin inside the union.
        Dim rectScreen As New Rectangle(0, 0, 0, 0)
        Dim bmpCapture As Bitmap
        Dim g As Graphics

        Dim screens As System.Windows.Forms.Screen() = System.Windows.Forms.Screen.AllScreens
        Dim screen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.PrimaryScreen

        'Work out the true extents to cover all monitors - which could be in a negative coordinate space
        For Each screen In screens
            ' Example: a 1920x1080 primary screen at 0,0 and a 1280x1024 monitor at -1280,0 give a
            ' union of -1280,0,3200,1080.
            rectScreen = Rectangle.Union(rectScreen, screen.Bounds)
        Next

        'define a 32-bit ARGB (8 bits per channel) image of the screen's dimensions in pixels
        bmpCapture = New Bitmap(rectScreen.Width, rectScreen.Height)

        'create a Graphics object to operate on the Image
        g = Graphics.FromImage(bmpCapture)

        'Set the quality of the rendered image
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed

        'If the extents are negative, we will need make the window as big as both monitors combined (in screen space).
        g.FillRectangle(SystemBrushes.Desktop, 0, 0, rectScreen.Width - rectScreen.X, rectScreen.Height - rectScreen.Y)

        'get the GDI device context for this Graphics context
        Dim hdcDestination As IntPtr = g.GetHdc

        'Copy to the bitmap the screenshot of the monitor(s)
        Dim result As Integer

        ' A new DC is created for each monitor and deleted in the same loop pass.
        Dim hdcScreen As IntPtr
        Dim x, y As Integer

        For Each screen In screens

            'Grab window
            hdcScreen = GDI32.CreateDC(IntPtr.Zero, screen.DeviceName, IntPtr.Zero, IntPtr.Zero)

            'Calculate where we are going to render to
            x = screen.Bounds.X - rectScreen.X
            ' These offsets move negative coordinates into the bitmap. In the example above, the
            ' left monitor is drawn at x 0 and the primary at x 1280.
            y = screen.Bounds.Y - rectScreen.Y

            ' The monitor DC has its origin at that monitor's top-left corner, so the source
            ' starts at 0,0.
            result = GDI32.StretchBlt(hdcDestination, x, y, screen.Bounds.Width, screen.Bounds.Height, hdcScreen, 0, 0, screen.Bounds.Width, screen.Bounds.Height, GDI32.SRCCOPY Or GDI32.CAPTUREBLT)

            'check we successfully transfered the image...
            If result = 0 Then
                Dim ex As New Win32Exception()

                ' A failed monitor is only traced. The loop goes on, and that area keeps the fill
                ' colour.
                Trace.WriteLine(ex)
            End If

            'and delete the device context that is no longer needed...
            GDI32.DeleteDC(hdcScreen)

        Next

        'release the GDI device context...
        g.ReleaseHdc(hdcDestination)

        'dispose of the Graphics context
        g.Dispose()

        Return bmpCapture

    End Function

    ''' <summary>
    ''' Copies the whole window, including title bar and borders. GetWindowRect gives its outer
    ''' size, and GetWindowDC has its origin at the window's top-left corner, so the copy starts at
    ''' 0,0.
    ''' </summary>
    Public Function CaptureWindow(ByVal handle As Integer) As Bitmap
        ' Wraps the Integer handle in the IntPtr that the calls below take.
        Dim hWnd As IntPtr = New IntPtr(handle)

        Dim rectWindow As New User32.RECT

        'get the size of the window
        User32.GetWindowRect(hWnd, rectWindow)

        'create a bitmap of the visible area of the window
        Dim bmpCapture As New Bitmap(rectWindow.Width, rectWindow.Height)

        'create a Graphics object to operate on the Image
        Dim g As Graphics
        g = Graphics.FromImage(bmpCapture)

        'get the GDI device context for this Graphics context
        Dim hdcDestination As IntPtr = g.GetHdc

        'get the device context for the window
        Dim hdcWindow As IntPtr = User32.GetWindowDC(hWnd)

        'Copy to the bitmap the screenshot of the window
        GDI32.BitBlt(hdcDestination, 0, 0, rectWindow.Width, rectWindow.Height, hdcWindow, 0, 0, GDI32.SRCCOPY Or GDI32.CAPTUREBLT)

        'release the GDI device context...
        g.ReleaseHdc(hdcDestination)

        'and release the window's device context...
        User32.ReleaseDC(hWnd, hdcWindow)

        'dispose of the Graphics context
        g.Dispose()

        Return bmpCapture
    End Function


    ''' <summary>
    ''' Returns the first installed encoder whose MIME type matches exactly, or Nothing when none
    ''' matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal strMimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = strMimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function
End Class
