Module ScreenShooter
    Dim sc As ScreenCapture = New ScreenCapture

    <STAThread()> _
    Sub Main()
        ' Element 0 is the program path, so the first user argument is args(1). The expected forms
        ' are "-S fmt [quality] file", "-W fmt handle [quality] file" and "-R fmt [quality]
        ' x,y,w,h file". The quality value appears only with -JPG.
        Dim args As String() = System.Environment.GetCommandLineArgs()
        Select Case args(1).ToUpper
            Case "-S"
                Select Case args(2).ToUpper
                    Case "-JPG"
                        sc.CaptureDesktopToFile _
                            (args(4), args(2), args(3))
                        Exit Select
                    Case Else
                        sc.CaptureDesktopToFile _
                            (args(3), args(2))
                End Select
                Exit Select
            Case "-W"
                ' The string is converted implicitly, so a non-numeric handle throws here for
                ' every format.
                Dim param1 As Integer = args(3)
                Select Case args(2).ToUpper
                    Case "-JPG"
                        ' This is the only path that catches errors. It prints the message and
                        ' still reaches the final output line.
                        Try
                            sc.CaptureWindowToFile _
                        (args(5), param1, args(2), args(4))
                        Catch e As Exception
                            Console.WriteLine(e.Message)
                        End Try
                        Exit Select
                    Case Else
                        sc.CaptureWindowToFile _
                      (args(4), param1, args(2))

                End Select
                Exit Select
            Case "-R"
                Select Case args(2).ToUpper
                    Case "-JPG"
                        sc.CaptureRectangleToFile _
                            (args(5), args(2), args(4), args(3))
                        Exit Select
                    Case Else
                        sc.CaptureRectangleToFile _
                            (args(4), args(2), args(3))
                End Select
                Exit Select
        End Select

        ' This is printed after every path that returns normally, including an unrecognized first
        ' switch.
        Console.WriteLine("1")
    End Sub
End Module
