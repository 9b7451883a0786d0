Module ScreenShooter
    Dim sc As ScreenCapture = New ScreenCapture

    <STAThread()> _
    Sub Main()
        ' Element 0 is the program path, so the first user argument is args(1). The expected forms
        ' are "-S fmt [quality] file", "-W fmt handle [quality] file" and "-R fmt [quality]
        ' x,y,w,h file". The quality value appears only with -JPG.
        Dim args As String() = System.Environment.GetCommandLineArgs()
        ' With the program path, -S needs 4 elements and -W and -R 5; -JPG adds the quality. An
        ' unrecognized switch needs nothing more.
        Dim needed As Integer = 2
        If args.Length > 1 AndAlso args(1).ToUpper = "-S" Then needed = 4
        If args.Length > 1 AndAlso (args(1).ToUpper = "-W" OrElse args(1).ToUpper = "-R") Then needed = 5
        If needed > 2 AndAlso args.Length > 2 AndAlso args(2).ToUpper = "-JPG" Then needed += 1
        If args.Length < needed Then
            Console.WriteLine("Usage: ScreenShotter -S fmt [quality] file | -W fmt handle [quality] file | -R fmt [quality] x,y,w,h file")
            Environment.ExitCode = 1
            Return
        End If
        Select Case args(1).ToUpper
            Case "-S"
                Select Case args(2).ToUpper
                    Case "-JPG"
                        sc.CaptureDesktopToFile _
                            (args(4), args(2), args(3))
                    Case Else
                        sc.CaptureDesktopToFile _
                            (args(3), args(2))
                End Select
            Case "-W"
                ' The string is converted implicitly, so a non-numeric handle throws here for
                ' every format.
                Dim hWnd As Integer = args(3)
                Select Case args(2).ToUpper
                    Case "-JPG"
                        ' This is the only path that catches errors. It prints the message and
                        ' ends without the final output line.
                        Try
                            sc.CaptureWindowToFile _
                        (args(5), hWnd, args(2), args(4))
                        Catch e As Exception
                            Console.WriteLine(e.Message)
                            Environment.ExitCode = 1
                            Return
                        End Try
                    Case Else
                        sc.CaptureWindowToFile _
                      (args(4), hWnd, args(2))

                End Select
            Case "-R"
                Select Case args(2).ToUpper
                    Case "-JPG"
                        sc.CaptureRectangleToFile _
                            (args(5), args(2), args(4), args(3))
                    Case Else
                        sc.CaptureRectangleToFile _
                            (args(4), args(2), args(3))
                End Select
        End Select

        ' This is printed after every capture that returns normally, and after an unrecognized first
        ' switch.
        Console.WriteLine("1")
    End Sub
End Module
