' Stand-in for SFML.Net's RenderWindow: a real CSFML 2.5 window whose events DispatchEvents hands
' on as .NET events.
Imports System.Runtime.InteropServices
Imports SFML.Window

Namespace SFML.Graphics
    Public Class RenderWindow
        Implements IDisposable
        Private Handle As IntPtr
        ' Large enough for every member of CSFML's sfEvent union.
        Private ReadOnly EventBuffer As IntPtr = Marshal.AllocHGlobal(64)

        Public Event Closed As EventHandler
        Public Event KeyPressed As EventHandler(Of KeyEventArgs)
        Public Event KeyReleased As EventHandler(Of KeyEventArgs)
        Public Event TextEntered As EventHandler(Of TextEventArgs)
        Public Event MouseButtonPressed As EventHandler(Of MouseButtonEventArgs)
        Public Event MouseButtonReleased As EventHandler(Of MouseButtonEventArgs)
        Public Event MouseMoved As EventHandler(Of MouseMoveEventArgs)
        Public Event MouseWheelMoved As EventHandler(Of MouseWheelEventArgs)
        Public Event MouseEntered As EventHandler
        Public Event MouseLeft As EventHandler
        Public Event JoystickButtonPressed As EventHandler(Of JoystickButtonEventArgs)
        Public Event JoystickButtonReleased As EventHandler(Of JoystickButtonEventArgs)
        Public Event JoystickMoved As EventHandler(Of JoystickMoveEventArgs)
        Public Event JoystickConnected As EventHandler(Of JoystickConnectEventArgs)
        Public Event JoystickDisconnected As EventHandler(Of JoystickConnectEventArgs)

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfRenderWindow_createUnicode(mode As VideoMode, title As Integer(), style As UInteger, settings As IntPtr) As IntPtr
        End Function
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_destroy(window As IntPtr)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_close(window As IntPtr)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Function sfRenderWindow_isOpen(window As IntPtr) As Integer
        End Function
        <DllImport(Csfml.Graphics)>
        Private Shared Function sfRenderWindow_pollEvent(window As IntPtr, evt As IntPtr) As Integer
        End Function
        <DllImport(Csfml.Graphics)>
        Private Shared Function sfRenderWindow_getPosition(window As IntPtr) As Vector2i
        End Function
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setPosition(window As IntPtr, position As Vector2i)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setSize(window As IntPtr, size As Vector2u)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setUnicodeTitle(window As IntPtr, title As Integer())
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setIcon(window As IntPtr, width As UInteger, height As UInteger, pixels As Byte())
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setVisible(window As IntPtr, visible As Integer)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setVerticalSyncEnabled(window As IntPtr, enabled As Integer)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setMouseCursorVisible(window As IntPtr, show As Integer)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setKeyRepeatEnabled(window As IntPtr, enabled As Integer)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_setFramerateLimit(window As IntPtr, limit As UInteger)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_clear(window As IntPtr, color As Color)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfRenderWindow_display(window As IntPtr)
        End Sub
        <DllImport(Csfml.Graphics)>
        Private Shared Function sfMouse_getPositionRenderWindow(relativeTo As IntPtr) As Vector2i
        End Function
        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfMouse_setPositionRenderWindow(position As Vector2i, relativeTo As IntPtr)
        End Sub

        Public Sub New(mode As VideoMode, title As String, style As Styles)
            Handle = sfRenderWindow_createUnicode(mode, Utf32(title), CUInt(style), IntPtr.Zero)
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return sfRenderWindow_isOpen(Handle) <> 0
            End Get
        End Property

        Public Sub Close()
            sfRenderWindow_close(Handle)
        End Sub

        ''' <summary>
        ''' SFML.Net's RenderWindow also frees its native window when finalized, but this one has no
        ''' finalizer, so the window and EventBuffer are released only by Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Handle <> IntPtr.Zero Then sfRenderWindow_destroy(Handle) : Marshal.FreeHGlobal(EventBuffer)
            Handle = IntPtr.Zero
        End Sub

        Public Property Position As Vector2i
            Get
                Return sfRenderWindow_getPosition(Handle)
            End Get
            Set(value As Vector2i)
                sfRenderWindow_setPosition(Handle, value)
            End Set
        End Property

        Public WriteOnly Property Size As Vector2u
            Set(value As Vector2u)
                sfRenderWindow_setSize(Handle, value)
            End Set
        End Property

        Public Sub SetTitle(title As String)
            sfRenderWindow_setUnicodeTitle(Handle, Utf32(title))
        End Sub

        Public Sub SetIcon(width As UInteger, height As UInteger, pixels As Byte())
            sfRenderWindow_setIcon(Handle, width, height, pixels)
        End Sub

        Public Sub SetVisible(visible As Boolean)
            sfRenderWindow_setVisible(Handle, If(visible, 1, 0))
        End Sub

        Public Sub SetVerticalSyncEnabled(enabled As Boolean)
            sfRenderWindow_setVerticalSyncEnabled(Handle, If(enabled, 1, 0))
        End Sub

        Public Sub SetMouseCursorVisible(show As Boolean)
            sfRenderWindow_setMouseCursorVisible(Handle, If(show, 1, 0))
        End Sub

        Public Sub SetKeyRepeatEnabled(enabled As Boolean)
            sfRenderWindow_setKeyRepeatEnabled(Handle, If(enabled, 1, 0))
        End Sub

        Public Sub SetFramerateLimit(limit As UInteger)
            sfRenderWindow_setFramerateLimit(Handle, limit)
        End Sub

        Public Function InternalGetMousePosition() As Vector2i
            Return sfMouse_getPositionRenderWindow(Handle)
        End Function

        Public Sub InternalSetMousePosition(position As Vector2i)
            sfMouse_setPositionRenderWindow(position, Handle)
        End Sub

        Public Sub Clear(color As Color)
            sfRenderWindow_clear(Handle, color)
        End Sub

        Public Sub Draw(drawable As Drawable)
            drawable.DrawOn(Handle)
        End Sub

        Public Sub Display()
            sfRenderWindow_display(Handle)
        End Sub

        Private Function Field(offset As Integer) As Integer
            Return Marshal.ReadInt32(EventBuffer, offset)
        End Function

        ''' <summary>
        ''' Takes every waiting CSFML event and raises its event, with the fields of CSFML's sfEvent
        ''' members (each starts with the type, then its 4-byte fields in order).
        ''' </summary>
        Public Sub DispatchEvents()
            While sfRenderWindow_pollEvent(Handle, EventBuffer) <> 0
                ' An event type with no case below is taken from the queue and raises nothing;
                ' SFML.Net's RenderWindow also declares and raises events such as Resized,
                ' LostFocus and GainedFocus, which this class lacks.
                Select Case Field(0)
                    Case 0
                        RaiseEvent Closed(Me, EventArgs.Empty)
                    Case 4
                        RaiseEvent TextEntered(Me, New TextEventArgs With {.Unicode = Char.ConvertFromUtf32(Field(4))})
                    Case 5
                        RaiseEvent KeyPressed(Me, New KeyEventArgs With {.Code = CType(Field(4), Keyboard.Key)})
                    Case 6
                        RaiseEvent KeyReleased(Me, New KeyEventArgs With {.Code = CType(Field(4), Keyboard.Key)})
                    Case 7
                        ' MouseWheelMoved, and MouseMoved below, carry default arguments here with
                        ' no wheel delta or mouse position, whereas SFML.Net fills these from the
                        ' CSFML event.
                        RaiseEvent MouseWheelMoved(Me, New MouseWheelEventArgs())
                    Case 9
                        RaiseEvent MouseButtonPressed(Me, New MouseButtonEventArgs With {.Button = CType(Field(4), Mouse.Button)})
                    Case 10
                        RaiseEvent MouseButtonReleased(Me, New MouseButtonEventArgs With {.Button = CType(Field(4), Mouse.Button)})
                    Case 11
                        RaiseEvent MouseMoved(Me, New MouseMoveEventArgs())
                    Case 12
                        RaiseEvent MouseEntered(Me, EventArgs.Empty)
                    Case 13
                        RaiseEvent MouseLeft(Me, EventArgs.Empty)
                    Case 14
                        RaiseEvent JoystickButtonPressed(Me, New JoystickButtonEventArgs With {.JoystickId = CUInt(Field(4)), .Button = CUInt(Field(8))})
                    Case 15
                        RaiseEvent JoystickButtonReleased(Me, New JoystickButtonEventArgs With {.JoystickId = CUInt(Field(4)), .Button = CUInt(Field(8))})
                    Case 16
                        RaiseEvent JoystickMoved(Me, New JoystickMoveEventArgs With {.JoystickId = CUInt(Field(4)), .Axis = CType(Field(8), Joystick.Axis), .Position = BitConverter.ToSingle(BitConverter.GetBytes(Field(12)), 0)})
                    Case 17
                        RaiseEvent JoystickConnected(Me, New JoystickConnectEventArgs With {.JoystickId = CUInt(Field(4))})
                    Case 18
                        RaiseEvent JoystickDisconnected(Me, New JoystickConnectEventArgs With {.JoystickId = CUInt(Field(4))})
                End Select
            End While
        End Sub
    End Class
End Namespace
