Imports System.Runtime.InteropServices

''' <summary>
''' What a user does at the X display the tests run on: finds windows, types, clicks, asks a window
''' to close and takes screenshots, through xdotool, ImageMagick's import and libX11.
''' </summary>
Public Module Desktop
    Public Function Run(program As String, arguments As String) As String
        Dim start As New Diagnostics.ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using process As Diagnostics.Process = Diagnostics.Process.Start(start)
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The X id of the visible window with this title, or "" if there is none.</summary>
    Public Function WindowId(title As String) As String
        Return Run("xdotool", "search --onlyvisible --name ""^" & title & "$""").Split({ControlChars.Lf}, StringSplitOptions.None)(0)
    End Function

    Public Function Screenshot() As Drawing.Bitmap
        Dim path As String = IO.Path.GetTempFileName() & ".png"
        Run("import", "-window root " & path)
        Using file As New Drawing.Bitmap(path)
            Return New Drawing.Bitmap(file)
        End Using
    End Function

    <StructLayout(LayoutKind.Explicit, Size:=192)>
    Private Structure ClientMessage
        <FieldOffset(0)> Public Type As Integer
        <FieldOffset(32)> Public Window As IntPtr
        <FieldOffset(40)> Public MessageType As IntPtr
        <FieldOffset(48)> Public Format As Integer
        <FieldOffset(56)> Public Data0 As IntPtr
    End Structure

    <DllImport("libX11.so.6")> Private Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Integer) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XSendEvent(display As IntPtr, window As IntPtr, propagate As Integer, mask As IntPtr, ByRef message As ClientMessage) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>Asks the window to close, as a window manager's close button does.</summary>
    Public Sub RequestClose(windowId As String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim message As New ClientMessage With {.Type = 33, .Window = New IntPtr(Long.Parse(windowId)), .Format = 32,
            .MessageType = XInternAtom(display, "WM_PROTOCOLS", 0), .Data0 = XInternAtom(display, "WM_DELETE_WINDOW", 0)}
        XSendEvent(display, message.Window, 0, IntPtr.Zero, message)
        XCloseDisplay(display)
    End Sub
End Module
