' Drives the built screensaver on the X display with xdotool and ImageMagick, as a user would.
Public Class ScreenSaverTests

    ''' <summary>
    ''' Reads all of standard output before waiting for exit, so a child that fills the pipe cannot
    ''' block, and trims the result for exact string comparison.
    ''' </summary>
    Private Shared Function Run(file As String, args As String) As String
        Dim p = Process.Start(New ProcessStartInfo(file, args) With {.RedirectStandardOutput = True})
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output.Trim()
    End Function

    ''' <summary>
    ''' Checks the condition at least once, then every 100 ms, and returns False once more than the
    ''' given seconds have passed.
    ''' </summary>
    Private Shared Function Within(seconds As Integer, condition As Func(Of Boolean)) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > seconds Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    Private Shared Function Pointer() As String
        ' The shell output's first two lines are the X= and Y= lines, joined into the form
        ' StartSaver compares against.
        Return String.Join(" ", Run("xdotool", "getmouselocation --shell").Split(ChrW(10)).Take(2))
    End Function

    Private Shared Function Middle() As String
        ' Returns an ImageMagick hash of a 200x200 crop of the root window, so two calls differ
        ' only if those pixels changed.
        Return Run("import", "-window root -crop 200x200+412+284 -format %# info:")
    End Function

    ' Starts the screensaver and waits until it has parked the pointer and shown its window.
    ' Returns the parked corner.
    Private Shared Function StartSaver(ByRef saver As Process) As Drawing.Point
        Dim size = Run("xdotool", "getdisplaygeometry").Split(" "c)
        ' Bottom-right pixel: a 1024 768 display gives (1023, 767).
        Dim corner As New Drawing.Point(CInt(size(0)) - 1, CInt(size(1)) - 1)
        ' Moving the pointer away first means reaching the corner shows the saver moved it.
        Run("xdotool", "mousemove 100 100")
        Dim exe = IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/MyScreenSaver.exe")
        saver = Process.Start(New ProcessStartInfo("mono", exe) With {.RedirectStandardError = True})
        Assert.True(Within(20, Function() Pointer() = $"X={corner.X} Y={corner.Y}"), Pointer())
        Assert.True(Within(10, Function() Run("xdotool", "search --name Screensaver") <> ""))
        Return corner
    End Function

    <Fact>
    Public Sub StartParksThePointerAndDrawsTheMovingDesktop()
        Dim saver As Process = Nothing
        Try
            StartSaver(saver)
            ' Consecutive captures differ while the drawn region is changing.
            Assert.True(Within(10, Function() Middle() <> Middle()))
        Finally
            ' Kill in Finally so a failed assertion leaves no saver running.
            If saver IsNot Nothing AndAlso Not saver.HasExited Then saver.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LeaveEndsOnlyWhenThePointerMovesMoreThanTenPixels()
        Dim saver As Process = Nothing
        Try
            Dim corner = StartSaver(saver)
            ' A move of 10 on each axis must leave it running, while 11 must end it.
            Run("xdotool", $"mousemove {corner.X - 10} {corner.Y - 10}")
            Threading.Thread.Sleep(1500)
            Assert.False(saver.HasExited)
            Run("xdotool", $"mousemove {corner.X - 11} {corner.Y - 11}")
            Assert.True(saver.WaitForExit(10000))
            Assert.Equal(0, saver.ExitCode)
            Assert.DoesNotContain("Exception", saver.StandardError.ReadToEnd())
        Finally
            If saver IsNot Nothing AndAlso Not saver.HasExited Then saver.Kill()
        End Try
    End Sub
End Class
