' Declares user32.dll functions, window message, style and flash values, and the RECT and
' FLASHWINFO layouts. To capture a window, ScreenCapture checks IsIconic and, if the window is
' minimized, sends WM_SYSCOMMAND with SC_RESTORE through SendMessage. It then calls
' SetForegroundWindow, sizes its bitmap from GetWindowRect and brackets a BitBlt between
' GetWindowDC and ReleaseDC. Most declarations take window handles as Integer, while the
' device-context and rectangle functions take IntPtr, so callers must convert, as CaptureWindow
' does with New IntPtr.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Because of the Flags attribute, these values combine with Or. The members equal to 0 mark the
''' default layout and cannot be detected with And.
''' </summary>
<Flags()> Public Enum ExtendedWindowStyleFlags As Integer

    WS_EX_DLGMODALFRAME = 1
    WS_EX_NOPARENTNOTIFY = 4
    WS_EX_TOPMOST = 8
    WS_EX_ACCEPTFILES = 16
    WS_EX_TRANSPARENT = 32
    WS_EX_MDICHILD = 64
    WS_EX_TOOLWINDOW = 128
    WS_EX_WINDOWEDGE = 256
    WS_EX_CLIENTEDGE = 512
    WS_EX_CONTEXTHELP = 1024
    WS_EX_RIGHT = 4096
    WS_EX_LEFT = 0
    WS_EX_RTLREADING = 8192
    WS_EX_LTRREADING = 0
    WS_EX_LEFTSCROLLBAR = 16384
    WS_EX_RIGHTSCROLLBAR = 0
    WS_EX_CONTROLPARENT = 65536
    WS_EX_STATICEDGE = 131072
    WS_EX_APPWINDOW = 262144
    WS_EX_LAYERED = 524288
    WS_EX_NOINHERITLAYOUT = 1048576
    WS_EX_LAYOUTRTL = 4194304
    WS_EX_COMPOSITED = 33554432
    WS_EX_NOACTIVATE = 134217728

End Enum

''' <summary>
''' WS_POPUP is the top bit, which shows as a negative Integer. WS_GROUP and WS_MINIMIZEBOX share
''' 131072, and WS_TABSTOP and WS_MAXIMIZEBOX share 65536, so converting such a value to a name may
''' give either member.
''' </summary>
<Flags()> Public Enum WindowStyleFlags As Integer

    WS_OVERLAPPED = 0
    WS_POPUP = -2147483648
    WS_CHILD = 1073741824
    WS_MINIMIZE = 536870912
    WS_VISIBLE = 268435456
    WS_DISABLED = 134217728
    WS_CLIPSIBLINGS = 67108864
    WS_CLIPCHILDREN = 33554432
    WS_MAXIMIZE = 16777216
    WS_BORDER = 8388608
    WS_DLGFRAME = 4194304
    WS_VSCROLL = 2097152
    WS_HSCROLL = 1048576
    WS_SYSMENU = 524288
    WS_THICKFRAME = 262144
    WS_GROUP = 131072
    WS_TABSTOP = 65536
    WS_MINIMIZEBOX = 131072
    WS_MAXIMIZEBOX = 65536

End Enum

Public Class User32

    Public Const WM_COMMAND As Integer = &H111
    ''' <summary>
    ''' CaptureWindowToFile sends this message with SC_RESTORE as wParam and 0 as lParam to bring a
    ''' minimized window back before capturing it.
    ''' </summary>
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const SC_RESTORE As Integer = &HF120
    Public Const SC_CLOSE As Integer = &HF060
    Public Const SC_MAXIMIZE As Integer = &HF030
    Public Const SC_MINIMIZE As Integer = &HF020

    ''' <summary>
    ''' These are indexes for GetWindowLong, which returns the style or extended style as an Integer
    ''' that can be read as WindowStyleFlags or ExtendedWindowStyleFlags.
    ''' </summary>
    Public Const GWL_STYLE As Integer = (-16)
    Public Const GWL_EXSTYLE As Integer = (-20)

    ''' <summary>
    ''' These values are bits: FLASHW_ALL is CAPTION Or TRAY (1 + 2 = 3), and FLASHW_TIMERNOFG
    ''' (&amp;HC) includes the FLASHW_TIMER bit (&amp;H4).
    ''' </summary>
    Public Const FLASHW_STOP As Integer = &H0
    Public Const FLASHW_CAPTION As Integer = &H1
    Public Const FLASHW_TRAY As Integer = &H2
    Public Const FLASHW_ALL As Integer = &H3
    Public Const FLASHW_TIMER As Integer = &H4
    Public Const FLASHW_TIMERNOFG As Integer = &HC

    ' This is the Windows API function that returns the handle
    ' of the desktop window
    <DllImport("user32.dll", EntryPoint:="GetDesktopWindow")> _
    Public Overloads Shared Function GetDesktopWindow() As IntPtr
    End Function

    ' This function retrieves the device context (DC) for the entire 
    ' window, including title bar, menus and scroll bars.
    ' The device context for the client area can be retrieved using the 
    ' GetDC function
    <DllImport("user32.dll", EntryPoint:="GetWindowDC")> _
    Public Overloads Shared Function GetWindowDC( _
        ByVal hWnd As IntPtr) As IntPtr
    End Function

    ' The release the device context (DC) for reuse.
    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> _
    Public Overloads Shared Function ReleaseDC( _
        ByVal hWnd As IntPtr, _
        ByVal hDC As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' This structure will contain information about the window
    ''' </summary>
    Public  Structure RECT
        ''' <summary>
        ''' GetWindowRect fills these fields in this order through a ByRef argument, so their order
        ''' and types must match the native layout. The values are screen coordinates and can be
        ''' negative on a monitor placed left of or above the primary one.
        ''' </summary>
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
        ''' <summary>
        ''' For example, left = -200 and right = 440 give a width of 640. CaptureWindow uses this
        ''' width, and the height below, as the bitmap size and the BitBlt extent.
        ''' </summary>
        Public ReadOnly Property Width() As Integer
            Get
                Return right - left
            End Get
        End Property
        Public ReadOnly Property Height() As Integer
            Get
                Return bottom - top
            End Get
        End Property
    End Structure

    ' This is the Windows API function that allows you to query the 
    ' window position (and implicitly the size).   
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> _
    Public Overloads Shared Function GetWindowRect( _
        ByVal hWnd As IntPtr, _
        ByRef rect As RECT) As IntPtr
    End Function

    ' Declare the EnumWindowsProc function
    Public  Delegate Function EnumWindowsProc( _
        ByVal hWnd As Integer, _
        ByVal lParam As Integer) _
        As Integer

    ' Declare the Windows API functions
    <DllImport("user32")> _
    Public Shared Function EnumWindows( _
        ByVal lpEnumProc As EnumWindowsProc, _
        ByVal lParam As Integer) As Integer
    End Function

    ' Declare the Windows API functions
    <DllImport("user32")> _
    Public Shared Function EnumChildWindows( _
        ByVal hWndParent As Integer, _
        ByVal lpEnumProc As EnumWindowsProc, _
        ByVal lParam As Integer) As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function IsWindowVisible(ByVal hWnd As Integer) _
    As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function GetWindowText(ByVal hWnd As Integer, _
            ByVal lpString As StringBuilder, _
            ByVal cch As Integer) As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function GetWindowTextLength(ByVal hWnd As Integer) _
        As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function BringWindowToTop(ByVal hwnd As Integer) _
        As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function SetForegroundWindow(ByVal hwnd As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' CaptureWindowToFile compares this result with 1 to decide whether to restore the window
    ''' first.
    ''' </summary>
    <DllImport("user32")> _
    Public Shared Function IsIconic(ByVal hwnd As Integer) As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function IsZoomed(ByVal hwnd As Integer) As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function GetClassName(ByVal hwnd As Integer, _
            ByVal lpClassName As StringBuilder, _
            ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32")> _
    Public Shared Function FlashWindowEx(ByRef pwfi As FLASHWINFO) As Integer
    End Function

    <DllImport("user32")> _
    Public Overloads Shared Function SendMessage(ByVal hwnd As Integer, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As Integer) As Integer
    End Function

    <DllImport("user32.dll")> _
    Public Shared Function GetWindowLong(ByVal hwnd As Integer, _
    ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' The fields are in the native order. cbSize must hold the size of this structure before it is
    ''' passed to FlashWindowEx.
    ''' </summary>
    Public Structure FLASHWINFO
        Dim cbSize As Integer
        Dim hWnd As IntPtr
        Dim dwFlags As Integer
        Dim uCount As Integer
        Dim dwTimeout As Integer
    End Structure
End Class
