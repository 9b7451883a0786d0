' Declares the gdi32.dll functions and raster-operation values that ScreenCapture uses to copy
' screen pixels into a managed bitmap. CaptureDesktop opens a device context for each monitor with
' CreateDC, copies it into the bitmap's own device context with StretchBlt, then frees it with
' DeleteDC. CaptureWindow copies a window's device context with BitBlt instead. Both pass SRCCOPY
' Or CAPTUREBLT as the raster operation.
Imports System.Runtime.InteropServices

Public Class GDI32
    ' Bit Block Transfer 
    <DllImport("gdi32.dll")> _
    Public Shared Function BitBlt(ByVal hObject As IntPtr, _
                                    ByVal nXDest As Integer, _
                                    ByVal nYDest As Integer, _
                                    ByVal nWidth As Integer, _
                                    ByVal nHeight As Integer, _
                                    ByVal hObjectSource As IntPtr, _
                                    ByVal nXSrc As Integer, _
                                    ByVal nYSrc As Integer, _
                                    ByVal dwRop As Integer) _
                                    As Boolean

    End Function

    <DllImport("gdi32.dll")> _
    Public Shared Function CreateCompatibleBitmap(ByVal hDC As IntPtr, _
                                                ByVal nWidth As Integer, _
                                                ByVal nHeight As Integer) _
                                                 As IntPtr

    End Function

    <DllImportAttribute("gdi32.dll")> _
    Public Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) _
                                              As IntPtr

    End Function

    <DllImport("gdi32.dll")> _
    Public Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean

    End Function

    <DllImport("gdi32.dll")> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean

    End Function

    <DllImport("gdi32.dll")> _
    Public Shared Function SelectObject(ByVal hDC As IntPtr, _
                                        ByVal hObject As IntPtr) _
                                        As IntPtr
    End Function

    ''' <summary>
    ''' The driver and output are passed as IntPtr.Zero and the device as a monitor's DeviceName,
    ''' which gives a context for that one display; the caller owns it and must free it with
    ''' DeleteDC.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Public Shared Function CreateDC(ByVal lpszDriver As IntPtr, _
                                    ByVal lpszDevice As String, _
                                    ByVal lpszOutput As IntPtr, _
                                    ByVal lpInitData As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' CaptureDesktop passes equal source and destination sizes, so no scaling happens. It treats a
    ''' result of 0 as failure, writes a Win32Exception to the trace and goes on with the next
    ''' monitor.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Public Shared Function StretchBlt(ByVal hdcDest As IntPtr, _
                                      ByVal xDst As Integer, _
                                      ByVal yDst As Integer, _
                                      ByVal cx As Integer, _
                                      ByVal cy As Integer, _
                                      ByVal hdcSrc As IntPtr, _
                                      ByVal xSrc As Integer, _
                                      ByVal ySrc As Integer, _
                                      ByVal cxSrc As Integer, _
                                      ByVal cySrc As Integer, _
                                      ByVal ulRop As Integer) As Integer

    End Function

    ''' <summary>
    ''' These are Shared fields, not constants, and are read each time a capture runs.
    ''' </summary>
    Public Shared SRCCOPY As Integer = 13369376
    Public Shared CAPTUREBLT As Integer = 1073741824

End Class
