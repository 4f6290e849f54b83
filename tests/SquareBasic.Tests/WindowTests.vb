Imports System.Drawing

''' <summary>What the game window reported before any Create, read before the window tests run.</summary>
Public Class BeforeCreate
    ''' <summary>
    ''' Each value is read in New, once, before any WindowTests test creates a window.
    ''' </summary>
    Public ReadOnly WidthResult As Boolean
    Public ReadOnly Reason As String
    Public ReadOnly IsOpen As Boolean

    Public Sub New()
        ' Reading the reason empties it, so Reason can only come from the Width read.
        Dim drain As Primitive = Errors.LastErrorReason
        ' Reading Width before Create gives False and leaves a reason.
        WidthResult = CBool(GameWindow.Width)
        Reason = CStr(Errors.LastErrorReason)
        IsOpen = CBool(GameWindow.IsOpen)
    End Sub
End Class

''' <summary>Jobs 15 to 17 and 24: the game window, its input and the example program, on the X display.</summary>
Public Class WindowTests
    Implements IClassFixture(Of BeforeCreate)
    Private ReadOnly Before As BeforeCreate

    Public Sub New(before As BeforeCreate)
        Me.Before = before
    End Sub

    ''' <summary>
    ''' One frame: pending events first, then a cleared background, the named objects in order, and
    ''' Display last to show the result.
    ''' </summary>
    Private Shared Sub Frame(ParamArray names As String())
        GameWindow.HandleEvents()
        GameWindow.Clear()
        For Each name As String In names
            GameWindow.Draw(name)
        Next
        GameWindow.Display()
    End Sub

    ''' <summary>Lets the X server and the window exchange events for a while.</summary>
    Private Shared Sub Pump()
        ' About 300 ms in ten steps, handling events each time so changes made through X reach the
        ' window and its state.
        For i As Integer = 1 To 10
            Threading.Thread.Sleep(30)
            GameWindow.HandleEvents()
        Next
    End Sub

    <Fact>
    Public Sub MembersBeforeCreateReportInitializationInvalid()
        Assert.False(Before.WidthResult)
        Assert.Equal("InitializationInvalid", Before.Reason)
        Assert.False(Before.IsOpen)
    End Sub

    <Fact>
    Public Sub WindowDrawsAndItsPropertiesReachTheWindow()
        Assert.True(CBool(GameWindow.Create("First Window", 200, 150, False)))
        ' A second Create replaces the first window, whose title then yields no id.
        Assert.True(CBool(GameWindow.Create("Game Test", 200, 150, False)))
        Pump()
        Assert.Equal("", WindowId("First Window"))
        Dim id As String = WindowId("Game Test")
        Assert.NotEqual("", id)
        Assert.Equal("Game Test", CStr(GameWindow.Title))

        ' Each change is checked from outside, through the title X finds and the geometry xdotool
        ' reports.
        GameWindow.Title = "Renamed Game"
        GameWindow.PositionX = 40
        GameWindow.PositionY = 30
        GameWindow.Width = 240
        GameWindow.Height = 160
        Pump()
        Assert.Equal(id, WindowId("Renamed Game"))
        Dim geometry As String = Run("xdotool", "getwindowgeometry " & id)
        Assert.Contains("Position: 40,30", geometry)
        Assert.Contains("Geometry: 240x160", geometry)
        ' The test expects the display to be 1024 by 768.
        Assert.Equal(1024.0, CDbl(GameWindow.ScreenWidth))
        Assert.Equal(768.0, CDbl(GameWindow.ScreenHeight))

        SquareBasic.ImageList.CreateNew("window icon", 16, 16)
        GameWindow.Icon = "window icon"
        ' The 16 by 16 icon image shows up as its size in the window's _NET_WM_ICON property.
        Assert.Contains("16", Run("xprop", "-id " & id & " _NET_WM_ICON"))
        GameWindow.MouseCursorVisible = False
        GameWindow.UseVerticalSync = True
        GameWindow.UseKeyRepeat = True
        Assert.Equal({False, True, True}, {CBool(GameWindow.MouseCursorVisible), CBool(GameWindow.UseVerticalSync), CBool(GameWindow.UseKeyRepeat)})

        GameWindow.BackgroundColor = "Blue"
        Assert.Equal("Blue", CStr(GameWindow.BackgroundColor))
        ' A 50 by 40 red box at window point 10,10, on a blue background.
        GraphicObjects.AddRectangle("window box", 50, 40)
        GraphicObjects.SetColor("window box", "Red", 255)
        GraphicObjects.SetPositionX("window box", 10)
        GraphicObjects.SetPositionY("window box", 10)
        ' At 20 frames per second each frame takes about 50 ms, which the DeltaTime and Framerate
        ' ranges below allow with room for slow machines.
        GameWindow.MaximumFramerate = 20
        Assert.Equal(20.0, CDbl(GameWindow.MaximumFramerate))
        For i As Integer = 1 To 3
            Frame("window box")
        Next
        Assert.InRange(CDbl(GameWindow.DeltaTime), 0.03, 0.5)
        Assert.InRange(CDbl(GameWindow.Framerate), 2, 30)
        Dim shot As Bitmap = Screenshot()
        ' The window sits at screen 40,30, so screen 70,60 is window 30,30, inside the box
        ' spanning 10 to 60 across and 10 to 50 down.
        Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(40 + 30, 30 + 30).ToArgb())
        ' Screen 190,130 is window 150,100, past the box but inside the 240 by 160 window, so it
        ' shows the background.
        Assert.Equal(Color.Blue.ToArgb(), shot.GetPixel(40 + 150, 30 + 100).ToArgb())

        ' A hidden window is not found by title; showing it again gives back the same id, so the
        ' window is not rebuilt.
        GameWindow.Visible = False
        Pump()
        Assert.Equal("", WindowId("Renamed Game"))
        GameWindow.Visible = True
        Pump()
        Assert.Equal(id, WindowId("Renamed Game"))

        Assert.True(CBool(GameWindow.Close()))
        Assert.False(CBool(GameWindow.IsOpen))
        ' The box is removed so later tests start without it.
        GraphicObjects.RemoveObject("window box")
    End Sub

    <Fact>
    Public Sub FullScreenWindowCoversTheScreen()
        Assert.True(CBool(GameWindow.Create("Full Test", 1024, 768, True)))
        Pump()
        ' A full-screen window must cover the whole 1024 by 768 display.
        Assert.Contains("Geometry: 1024x768", Run("xdotool", "getwindowgeometry " & WindowId("Full Test")))
        GameWindow.Close()
    End Sub

    <Fact>
    Public Sub KeyboardMouseAndCloseRequestsReachTheHandlers()
        GameWindow.Create("Input Test", 200, 150, False)
        ' Placing the window at screen 100,100 makes screen 150,160 the window point 50,60 checked
        ' below.
        GameWindow.PositionX = 100
        GameWindow.PositionY = 100
        Pump()
        Dim id As String = WindowId("Input Test")
        Dim raised As New List(Of String)
        ' The delegates are kept so RemoveHandler gets the same instances AddHandler got; new
        ' lambdas would detach nothing.
        Dim handlers As New Dictionary(Of String, SmallBasicCallback) From {
            {"KeyPressed", Sub() raised.Add("KeyPressed")}, {"KeyReleased", Sub() raised.Add("KeyReleased")},
            {"TextEntered", Sub() raised.Add("TextEntered")}, {"MouseButtonPressed", Sub() raised.Add("MouseButtonPressed")},
            {"MouseButtonReleased", Sub() raised.Add("MouseButtonReleased")}, {"MouseMoved", Sub() raised.Add("MouseMoved")},
            {"MouseWheelMoved", Sub() raised.Add("MouseWheelMoved")}, {"MouseEntered", Sub() raised.Add("MouseEntered")},
            {"MouseLeft", Sub() raised.Add("MouseLeft")}, {"Closed", Sub() raised.Add("Closed")}}
        AddHandler GameWindow.KeyPressed, handlers("KeyPressed")
        AddHandler GameWindow.KeyReleased, handlers("KeyReleased")
        AddHandler GameWindow.TextEntered, handlers("TextEntered")
        AddHandler GameWindow.MouseButtonPressed, handlers("MouseButtonPressed")
        AddHandler GameWindow.MouseButtonReleased, handlers("MouseButtonReleased")
        AddHandler GameWindow.MouseMoved, handlers("MouseMoved")
        AddHandler GameWindow.MouseWheelMoved, handlers("MouseWheelMoved")
        AddHandler GameWindow.MouseEntered, handlers("MouseEntered")
        AddHandler GameWindow.MouseLeft, handlers("MouseLeft")
        AddHandler GameWindow.Closed, handlers("Closed")
        Try
            Assert.True(CBool(GameWindow.UseKeyRepeat))
            GameWindow.UseKeyRepeat = False
            Assert.False(CBool(GameWindow.UseKeyRepeat))
            ' b is held for 1.2 seconds; with key repeat off it must raise KeyPressed once only.
            Run("xdotool", "windowfocus --sync " & id & " keydown b sleep 1.2 keyup b")
            Pump()
            Assert.Equal(1, raised.FindAll(Function(name) name = "KeyPressed").Count)
            GameWindow.UseKeyRepeat = True

            ' The pointer starts outside the window so moving in raises MouseEntered.
            Run("xdotool", "mousemove 10 10")
            Pump()
            ' In X, button 3 is the right button and 4 a wheel step up.
            Run("xdotool", "mousemove 150 160 windowfocus --sync " & id & " key a click 3 click 4")
            Pump()
            Assert.Equal("A", CStr(GameWindow.PressedKey))
            ' Reading PressedKey empties it; EnteredText below behaves the same way.
            Assert.False(CBool(GameWindow.PressedKey))
            Assert.Equal("A", CStr(GameWindow.ReleasedKey))
            Assert.Equal("a", CStr(GameWindow.EnteredText))
            Assert.False(CBool(GameWindow.EnteredText))
            Assert.Equal("Right", CStr(GameWindow.PressedMouseButton))
            Assert.Equal("Right", CStr(GameWindow.ReleasedMouseButton))
            Assert.Equal({50.0, 60.0}, {CDbl(GameWindow.MousePositionX), CDbl(GameWindow.MousePositionY)})
            GameWindow.MousePositionX = 20
            GameWindow.MousePositionY = 30
            Assert.Equal({20.0, 30.0}, {CDbl(GameWindow.MousePositionX), CDbl(GameWindow.MousePositionY)})
            ' Moving out again raises MouseLeft.
            Run("xdotool", "mousemove 10 10")
            Pump()

            ' With closing disallowed the close request leaves the window open and raises no
            ' Closed.
            GameWindow.AllowClosing = False
            RequestClose(id)
            Pump()
            Assert.True(CBool(GameWindow.IsOpen))
            Assert.DoesNotContain("Closed", raised)
            GameWindow.AllowClosing = True
            RequestClose(id)
            Pump()
            Assert.False(CBool(GameWindow.IsOpen))
            ' Every event had at least one firing by the end.
            For Each name As String In {"KeyPressed", "KeyReleased", "TextEntered", "MouseButtonPressed", "MouseButtonReleased",
                                        "MouseMoved", "MouseWheelMoved", "MouseEntered", "MouseLeft", "Closed"}
                Assert.Contains(name, raised)
            Next
        Finally
            ' Detached in any case, so later events no longer reach this test's list.
            RemoveHandler GameWindow.KeyPressed, handlers("KeyPressed")
            RemoveHandler GameWindow.KeyReleased, handlers("KeyReleased")
            RemoveHandler GameWindow.TextEntered, handlers("TextEntered")
            RemoveHandler GameWindow.MouseButtonPressed, handlers("MouseButtonPressed")
            RemoveHandler GameWindow.MouseButtonReleased, handlers("MouseButtonReleased")
            RemoveHandler GameWindow.MouseMoved, handlers("MouseMoved")
            RemoveHandler GameWindow.MouseWheelMoved, handlers("MouseWheelMoved")
            RemoveHandler GameWindow.MouseEntered, handlers("MouseEntered")
            RemoveHandler GameWindow.MouseLeft, handlers("MouseLeft")
            RemoveHandler GameWindow.Closed, handlers("Closed")
        End Try
    End Sub

    <Fact>
    Public Sub NoJoystickMeansNoJoystickEvents()
        GameWindow.Create("Joystick Test", 100, 100, False)
        Pump()
        ' With no joystick attached none is registered and every joystick property reads False.
        Assert.Equal(0.0, CDbl(GameWindow.RegisteredJoysticks.GetItemCount()))
        Assert.False(CBool(GameWindow.JoystickID))
        Assert.False(CBool(GameWindow.JoystickValue))
        Assert.False(CBool(GameWindow.JoystickEvent))
        GameWindow.Close()
    End Sub

    <Fact>
    Public Sub ExampleProgramDrawsItsShapesUntilClosed()
        ' Five levels up from the test output folder, then into the example's build output, where
        ' Example.exe is run with mono.
        Dim folder As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../example/bin/Debug/net48"))
        Dim start As New Diagnostics.ProcessStartInfo("mono", "Example.exe") With {.WorkingDirectory = folder, .UseShellExecute = False}
        Using example As Diagnostics.Process = Diagnostics.Process.Start(start)
            Dim id As String = ""
            ' Polls up to 100 times 100 ms, about 10 seconds, for the example's window to appear.
            For i As Integer = 1 To 100
                id = WindowId("SquareBasic example")
                If id <> "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.NotEqual("", id)
            ' Moving it to 0,0 makes window and screen coordinates the same for the pixel checks;
            ' the pause lets it redraw.
            Run("xdotool", "windowmove --sync " & id & " 0 0")
            Threading.Thread.Sleep(500)
            Dim shot As Bitmap = Screenshot()
            Assert.Equal(Color.Orange.ToArgb(), shot.GetPixel(60, 60).ToArgb())
            Assert.Equal(Color.Crimson.ToArgb(), shot.GetPixel(280, 80).ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), shot.GetPixel(200, 195).ToArgb())
            Assert.Equal(Color.CornflowerBlue.ToArgb(), shot.GetPixel(350, 250).ToArgb())
            RequestClose(id)
            ' The close request must end the process; WaitForExit returns False if 10 seconds pass
            ' first.
            Assert.True(example.WaitForExit(10000))
        End Using
    End Sub
End Class
