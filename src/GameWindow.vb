' Wraps one SFML render window as a Small Basic module, and extracts the native graphics library
' when the module is first used. Create builds the window and resets every cached setting, and
' most properties read or write those cached fields as well as the window itself. SFML event
' handlers, wired through the WithEvents field, record the latest key, mouse button, text or
' joystick data and then raise argument-less Small Basic events. The matching read-only properties
' hand that data back once and then clear it. Every property except IsOpen, and HandleEvents,
' Close, Draw, Clear and Display, report a UserCausedException through Errors.ThrowError until
' Create has produced a window.
Imports Microsoft.SmallBasic.Library
Imports SFML.Graphics
Imports SFML.Window
Imports System.Drawing

''' <summary>
''' As a Module, every member is shared, so the program has exactly one window slot and one set of
''' cached input values; a second Create replaces the window rather than adding another.
''' </summary>
<SmallBasicType()> _
Public Module GameWindow

#Region "Constructor"

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever object this field holds. When Create
    ''' assigns a new RenderWindow, Visual Basic detaches the handlers from the old object and
    ''' attaches them to the new one, so only the current window feeds the cached input fields. The
    ''' field is Nothing until Create runs.
    ''' </summary>
    Private WithEvents Window As RenderWindow

#End Region

#Region "Events"

    ''' <summary>
    ''' These events carry no data. Each SFML handler stores its details in a field before raising
    ''' the event, so a Small Basic callback can read PressedKey, JoystickValue and the like from
    ''' inside the handler.
    ''' </summary>
    Public Event KeyPressed As SmallBasicCallback
    Public Event KeyReleased As SmallBasicCallback
    Public Event MouseButtonPressed As SmallBasicCallback
    Public Event MouseButtonReleased As SmallBasicCallback
    Public Event Closed As SmallBasicCallback
    Public Event TextEntered As SmallBasicCallback
    Public Event MouseMoved As SmallBasicCallback
    Public Event MouseWheelMoved As SmallBasicCallback
    Public Event MouseEntered As SmallBasicCallback
    Public Event MouseLeft As SmallBasicCallback
    Public Event JoystickConnected As SmallBasicCallback
    Public Event JoystickDisconnected As SmallBasicCallback
    Public Event JoystickButtonPressed As SmallBasicCallback
    Public Event JoystickButtonReleased As SmallBasicCallback
    Public Event JoystickMoved As SmallBasicCallback

#End Region

#Region "Variables"

    Private __title As String
    Private __cursorvisible As Boolean = True
    ''' <summary>
    ''' Holds -1 when no key is waiting. Window_KeyPressed stores the SFML key code and PressedKey
    ''' reads it back and resets it to -1. Only the latest press is kept, so pressing A and then B
    ''' before a read yields B.
    ''' </summary>
    Private __pressedkey As Integer = -1
    Private __releasedkey As Integer = -1
    Private __usevsync As Boolean = False
    Private __repeatkey As Boolean = True
    Private __visible As Boolean = True
    Private __singlekey As Boolean = False
    ''' <summary>
    ''' Holds 0 for no frame-rate limit. The MaximumFramerate setter stores any value that is zero
    ''' or below as 0, so this field is never negative.
    ''' </summary>
    Private __maxfps As Integer = 0
    Private __allowclose As Boolean = True
    ''' <summary>
    ''' Position and size are cached copies. They are filled by Create and by the setters, and are
    ''' never read back from the window, so the getters return the last values written here.
    ''' </summary>
    Private __xpos As Integer
    Private __ypos As Integer
    Private __width As Integer
    Private __height As Integer
    ''' <summary>
    ''' Only the R, G and B parts are used, by Clear; alpha is ignored.
    ''' </summary>
    Private __bgcolor As Drawing.Color = Drawing.Color.Black
    ''' <summary>
    ''' Mouse-button counterparts of the key slots, using the same -1 "nothing pending" rule.
    ''' </summary>
    Private __pressedmousebutton As Integer = -1
    Private __releasedmousebutton As Integer = -1
    ''' <summary>
    ''' Set by every joystick handler and cleared to -1 when JoystickID is read.
    ''' </summary>
    Private __joystickid As Integer = -1
    ''' <summary>
    ''' Stays Nothing until Create builds a fresh list. Ids are kept in the order they were first
    ''' seen and are removed on disconnect.
    ''' </summary>
    Private __registeredjoysticks As List(Of Integer)
    Private __joystickvalue As Single
    Private __joystickevent As String
    ''' <summary>
    ''' A joystick value of 0 is a real reading, such as an axis at rest, so this flag tells a
    ''' pending value apart from none. False means JoystickValue has something to return.
    ''' </summary>
    Private __joystickvaluehandled As Boolean = True
    ''' <summary>
    ''' Holds only the most recent character from TextEntered. EnteredText empties it when read.
    ''' </summary>
    Private __enteredtext As String
    ''' <summary>
    ''' The timestamp of the end of the previous Display call. Framerate and DeltaTime are derived
    ''' from it.
    ''' </summary>
    Private __lastframetime As Date
    Private __framerate As Single
    Private __framedelta As Single

#End Region

#Region "Properties"

    ''' <summary>
    ''' The getter returns the cached flag rather than asking the window.
    ''' </summary>
    Public Property UseKeyRepeat() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __repeatkey
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.UseKeyRepeat")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __repeatkey = value
                    Window.SetKeyRepeatEnabled(__repeatkey)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.UseKeyRepeat")
            End Try
        End Set
    End Property

    Public Property Width() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __width
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Width")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    ' Width and height are always sent together, so the cached height is reused
                    ' here. Example: with __height 600, setting Width to 800 sends a size of 800
                    ' by 600. A negative value makes CUInt throw, and that error goes to
                    ' Errors.ThrowError.
                    __width = CInt(value)
                    Window.Size = New SFML.Window.Vector2u(CUInt(__width), CUInt(__height))
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Width")
            End Try
        End Set
    End Property

    Public Property Height() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __height
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Height")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __height = CInt(value)
                    Window.Size = New SFML.Window.Vector2u(CUInt(__width), CUInt(__height))
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Height")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Uses the cached window position, not the live one. Screen.GetBounds returns the bounds of
    ''' the display that contains that point. On several monitors, the result is the width of the
    ''' screen where the window's top-left corner was last recorded.
    ''' </summary>
    Public ReadOnly Property ScreenWidth() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Pnt As New Drawing.Point(__xpos, __ypos)
                    Return System.Windows.Forms.Screen.GetBounds(Pnt).Width
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.ScreenWidth")
                Return Logic.False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as ScreenWidth, taking the height of the display that holds the cached window
    ''' position.
    ''' </summary>
    Public ReadOnly Property ScreenHeight() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Pnt As New Drawing.Point(__xpos, __ypos)
                    Return System.Windows.Forms.Screen.GetBounds(Pnt).Height
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.ScreenHeight")
                Return Logic.False
            End Try
        End Get
    End Property

    Public Property BackgroundColor() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' Returns a name that ColorNameFinder.GetNearestName computes from the stored
                    ' colour, not the string that was passed to the setter.
                    Return ColorNameFinder.GetNearestName(__bgcolor)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.BackgroundColor")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    ' Color.FromName gives a colour with an ARGB value of 0 for a name it does not
                    ' know. Because Clear uses only R, G and B, an unknown name clears to black.
                    ' The new colour takes effect at the next Clear.
                    __bgcolor = Drawing.Color.FromName(value.ToString())
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.BackgroundColor")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The flag is checked in Window_Closed. While it is False, a close request neither raises
    ''' Closed nor closes the window.
    ''' </summary>
    Public Property AllowClosing() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __allowclose
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.AllowClosing")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __allowclose = value
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.AllowClosing")
            End Try
        End Set
    End Property

    Public Property MaximumFramerate() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' An unlimited rate is reported as Logic.False rather than 0. Example: after
                    ' setting -5 the getter gives False; after setting 60 it gives 60.
                    If __maxfps <= 0 Then
                        Return Logic.False
                    Else
                        Return __maxfps
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MaximumFramerate")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    Dim nval As Integer = CInt(value)
                    ' SFML treats a limit of 0 as no limit, so every value that is zero or below
                    ' switches limiting off.
                    If nval <= 0 Then
                        __maxfps = 0
                        Window.SetFramerateLimit(0)
                    Else
                        __maxfps = nval
                        Window.SetFramerateLimit(CUInt(__maxfps))
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MaximumFramerate")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reading consumes the pending key. The value is copied and the slot reset to -1 before
    ''' returning, so two reads after one press give the key name and then Logic.False.
    ''' </summary>
    Public ReadOnly Property PressedKey() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Value As Integer = __pressedkey
                    __pressedkey = -1
                    If Not Value = -1 Then
                        ' Converting the code to Keyboard.Key and calling ToString gives the enum
                        ' member name, such as "Escape". A code with no named member would come
                        ' back as its digits.
                        Return CType(Value, Keyboard.Key).ToString()
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PressedKey")
                Return Logic.False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Kept in a separate slot from PressedKey, so a press and a release can both be waiting at
    ''' once.
    ''' </summary>
    Public ReadOnly Property ReleasedKey() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Value As Integer = __releasedkey
                    __releasedkey = -1
                    If Not Value = -1 Then
                        Return CType(Value, Keyboard.Key).ToString()
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.ReleaseKey")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Consumed like PressedKey. The stored number is turned into a Mouse.Button name, such as
    ''' "Left".
    ''' </summary>
    Public ReadOnly Property PressedMouseButton() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Value As Integer = __pressedmousebutton
                    __pressedmousebutton = -1
                    If Not Value = -1 Then
                        Return CType(Value, Mouse.Button).ToString()
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PressedMouseButton")
                Return Logic.False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Release counterpart of PressedMouseButton, with its own slot and the same one-read
    ''' behaviour.
    ''' </summary>
    Public ReadOnly Property ReleasedMouseButton() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Dim Value As Integer = __releasedmousebutton
                    __releasedmousebutton = -1
                    If Not Value = -1 Then
                        Return CType(Value, Mouse.Button).ToString()
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.ReleasedMouseButton")
                Return Logic.False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike size and position, the mouse position is read live from the window on every access.
    ''' </summary>
    Public Property MousePositionX() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return Window.InternalGetMousePosition.X
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MousePositionX")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    ' The current Y is read back so that only the X coordinate changes.
                    Window.InternalSetMousePosition(New SFML.Window.Vector2i(CInt(value), Window.InternalGetMousePosition.Y))
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MousePositionX")
            End Try
        End Set
    End Property

    Public Property MousePositionY() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return Window.InternalGetMousePosition.Y
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MousePositionY")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    ' The current X is read back so that only the Y coordinate changes.
                    Window.InternalSetMousePosition(New SFML.Window.Vector2i(Window.InternalGetMousePosition().X, CInt(value)))
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MousePositionY")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter reflects the last value written here or by Create, not a query to the window.
    ''' </summary>
    Public Property Visible() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __visible
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Visible")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __visible = CBool(value)
                    Window.SetVisible(__visible)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Visible")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Create and this setter are the only places that write __title; the getter returns that
    ''' cached string.
    ''' </summary>
    Public Property Title() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __title
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Title")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __title = CStr(value)
                    Window.SetTitle(__title)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Title")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Cached like Visible. The setter pushes the flag to the window, and the getter returns the
    ''' stored copy.
    ''' </summary>
    Public Property MouseCursorVisible() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __cursorvisible
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MouseCursorVisible")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __cursorvisible = CBool(value)
                    Window.SetMouseCursorVisible(__cursorvisible)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.MouseCursorVisible")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Cached like Visible. Create resets the stored copy to False.
    ''' </summary>
    Public Property UseVerticalSync() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __usevsync
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.UseVerticalSync")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __usevsync = CBool(value)
                    Window.SetVerticalSyncEnabled(__usevsync)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.UseVerticalSync")
            End Try
        End Set
    End Property

    Public WriteOnly Property Icon() As Primitive
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    ' Icons come only from images already held in Globals.Images under the given
                    ' name. Any other name raises ImageNotFound.
                    If Globals.Images.ContainsKey(value) Then
                        ' The stored image is encoded as PNG into memory and decoded by SFML. This
                        ' gives an SFML.Graphics.Image whose Pixels array holds the raw RGBA data
                        ' that SetIcon needs, along with its width and height.
                        Dim PngStream As New IO.MemoryStream
                        Globals.Images.Item(value).Save(PngStream, Drawing.Imaging.ImageFormat.Png)
                        Dim IconImage As New SFML.Graphics.Image(PngStream)
                        Window.SetIcon(IconImage.Size.X, IconImage.Size.Y, IconImage.Pixels)
                    Else
                        Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" + CStr(value) + "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Icon")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The position is cached from the window at Create and changed only through these setters, so
    ''' the getter returns those values.
    ''' </summary>
    Public Property PositionX() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __xpos
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PositionX")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __xpos = CInt(value)
                    ' Position needs both coordinates, so the cached Y is sent with the new X.
                    Window.Position = New SFML.Window.Vector2i(__xpos, __ypos)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PositionX")
            End Try
        End Set
    End Property

    Public Property PositionY() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return __ypos
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PositionY")
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(Window) Then
                    __ypos = CInt(value)
                    ' The cached X is sent with the new Y, mirroring PositionX.
                    Window.Position = New SFML.Window.Vector2i(__xpos, __ypos)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.PositionY")
            End Try
        End Set
    End Property

    Public ReadOnly Property Framerate() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' Rounded to one decimal place for display. Example: a measured 59.94 is
                    ' returned as 59.9, while DeltaTime stays unrounded.
                    Return System.Math.Round(__framerate, 1)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.Framerate")
            End Try
        End Get
    End Property

    Public ReadOnly Property DeltaTime() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' Seconds between the last two Display calls, as stored there. It is 0 until a
                    ' second Display has run after Create.
                    Return __framedelta
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.DeltaTime")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This is the one property that does not report an error before Create. It returns Logic.False
    ''' there, so a script can test it before any window exists.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    Return Window.IsOpen
                Else
                    Return Logic.False
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.IsOpen")
                Return Logic.False
            End Try
        End Get
    End Property

    Public ReadOnly Property EnteredText() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' An empty string means nothing is waiting. A stored character is returned
                    ' once and then cleared, so a second read gives Logic.False.
                    If Not __enteredtext = String.Empty Then
                        Dim Value As String = __enteredtext
                        __enteredtext = ""
                        Return Value
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.EnteredText")
                Return Logic.False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' JoystickID, JoystickValue and JoystickEvent are cleared independently. Reading one leaves
    ''' the other two pending.
    ''' </summary>
    Public ReadOnly Property JoystickID() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    If Not __joystickid = -1 Then
                        Dim Value As Integer = __joystickid
                        __joystickid = -1
                        Return Value
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.JoystickID")
                Return Logic.False
            End Try
        End Get
    End Property

    Public ReadOnly Property JoystickValue() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' The handled flag, not the value itself, decides whether anything is pending.
                    ' This is how an axis reading of exactly 0 can still be returned. After one
                    ' read the flag is True and later reads give Logic.False.
                    If Not __joystickvaluehandled Then
                        Dim Value As Single = __joystickvalue
                        __joystickvalue = 0
                        __joystickvaluehandled = True
                        Return Value
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.JoystickValue")
                Return Logic.False
            End Try
        End Get
    End Property

    Public ReadOnly Property JoystickEvent() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' Holds "BP" for a button press, "BR" for a release, or an axis name from a
                    ' move. It is cleared after one read.
                    If Not __joystickevent = String.Empty Then
                        Dim Value As String = __joystickevent
                        __joystickevent = ""
                        Return Value
                    Else
                        Return Logic.False
                    End If
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.JoystickEvent")
                Return Logic.False
            End Try
        End Get
    End Property

    Public ReadOnly Property RegisteredJoysticks() As Primitive
        Get
            Try
                If Not IsNothing(Window) Then
                    ' Builds a Small Basic array keyed 0, 1, 2 and so on, because Value.Count is
                    ' read before each Add. Example: registered ids 0 and 3 give {0: 0, 1: 3}.
                    Dim Value As New Dictionary(Of Primitive, Primitive)
                    For Each Item As Integer In __registeredjoysticks
                        Value.Add(Value.Count, Item)
                    Next
                    Return New Primitive(Value)
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "GameWindow.RegisteredJoysticks")
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' A module's Sub New runs once, before any of its members is first used. It unpacks the native
    ''' graphics library into the current folder before any RenderWindow can be built.
    ''' </summary>
    Sub New()
        Try
            ' An IntPtr of 8 bytes means a 64-bit process, so the 64-bit library is extracted;
            ' otherwise the 32-bit one is.
            If IntPtr.Size = 8 Then
                Tools.Extract64Video(".")
            Else
                Tools.Extract32Video(".")
            End If
        Catch ex As Exception
            ' Failure is treated as fatal: the user sees a message box and Program.End stops the
            ' program, because no window could work without the library.
            MsgBox("The graphics library cannot be extracted!" + vbCr + _
            "Maybe there's already an instance of this Program running inside this Folder?" + vbCr + _
            "This program will be terminated!", MsgBoxStyle.Critical, "Very critical error!")
            Program.End()
        End Try
    End Sub

    Public Function Create(Title As Primitive, _
                           Width As Primitive, _
                           Height As Primitive, _
                           FullScreen As Primitive) As Primitive
        Try
            ' Any window that is still open is closed first, so at most one window is ever
            ' open. It is released, and its field value is replaced below.
            If Not IsNothing(Window) Then
                If Window.IsOpen Then Window.Close()
                Window.Dispose()
            End If
            ' Width and height go through CInt and then CUInt, so a negative size throws an
            ' OverflowException. That error is caught below, reported through Errors.ThrowError,
            ' and Create returns Logic.False.
            Dim X As UInt32 = CUInt(CInt(Width)) : Dim Y As UInt32 = CUInt(CInt(Height)) : Dim F As Boolean = Primitive.ConvertToBoolean(FullScreen) : Dim T As String = CStr(Title)
            ' Full screen uses Styles.Fullscreen. Otherwise Styles.Close gives a fixed-size window
            ' with a close button, which keeps the cached width and height matching the window.
            If F Then
                Window = New RenderWindow(New VideoMode(X, Y), T, Styles.Fullscreen)
            Else
                Window = New RenderWindow(New VideoMode(X, Y), T, Styles.Close)
            End If
            ' Every cached field is reset for the new window, so settings, pending input and
            ' joystick registrations from an earlier window do not carry over. __lastframetime
            ' starts the timing for the first Display call.
            __height = CInt(Y)
            __width = CInt(X)
            __title = T
            __xpos = Window.Position.X
            __ypos = Window.Position.Y
            __enteredtext = ""
            __joystickvalue = 0
            __joystickevent = ""
            __joystickvaluehandled = True
            __registeredjoysticks = New List(Of Integer)
            __framerate = 0
            __framedelta = 0
            __lastframetime = Now
            __cursorvisible = True
            __pressedkey = -1
            __releasedkey = -1
            __usevsync = False
            __repeatkey = True
            __visible = True
            __singlekey = False
            __maxfps = 0
            __allowclose = True
            __bgcolor = Drawing.Color.Black
            __pressedmousebutton = -1
            __releasedmousebutton = -1
            __joystickid = -1
            Return Logic.True
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.Create")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Passes the window to Tools.DoStuff without drawing, for loops that need to run without
    ''' rendering a frame.
    ''' </summary>
    Public Function HandleEvents() As Primitive
        Try
            If Not IsNothing(Window) Then
                Tools.DoStuff(Window)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.HandleEvents")
            Return Logic.False
        End Try
    End Function

    Public Function Close() As Primitive
        Try
            If Not IsNothing(Window) Then
                ' The window is closed but not disposed; IsOpen turns False and a later Create
                ' disposes it. The Closed Small Basic event is raised only from Window_Closed, not
                ' by this call.
                Window.Close()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.Close")
            Return Logic.False
        End Try
    End Function

    Public Function Draw(Name As Primitive) As Primitive
        Try
            If Not IsNothing(Window) Then
                ' Only objects registered in Globals.Drawables under this name can be drawn.
                ' Anything else raises ObjectNotFound.
                If Globals.Drawables.ContainsKey(Name) Then
                    Window.Draw(Globals.Drawables(Name))
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" + CStr(Name) + "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.Draw")
            Return Logic.False
        End Try
    End Function

    Public Function Clear() As Primitive
        Try
            If Not IsNothing(Window) Then
                ' Tools.DoStuff runs on the window before the back buffer is cleared, just as in
                ' HandleEvents and Display.
                Tools.DoStuff(Window)
                ' A new SFML colour is built from only R, G and B, so any alpha in __bgcolor is
                ' dropped.
                Window.Clear(New SFML.Graphics.Color(__bgcolor.R, __bgcolor.G, __bgcolor.B))
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.Clear")
            Return Logic.False
        End Try
    End Function

    Public Function Display() As Primitive
        Try
            If Not IsNothing(Window) Then
                Tools.DoStuff(Window)
                Window.Display()
                ' The time is measured between two Display calls and is taken after
                ' Window.Display. Any wait for vertical sync or for the frame-rate limit is
                ' therefore included. Example: calls 0.016 s apart give DeltaTime 0.016 and
                ' Framerate 62.5. Calls within one tick of the clock give DeltaTime 0 and keep
                ' the last Framerate.
                __framedelta = (Now - __lastframetime).TotalSeconds
                If __framedelta > 0 Then __framerate = 1 / __framedelta
                ' Now is read again after the delta, so the next frame's interval starts at the
                ' end of this Display call.
                __lastframetime = Now
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The window hasn't been initalized yet!", "Initalize the window using the GameWindow.Create function!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GameWindow.Display")
            Return Logic.False
        End Try
    End Function

#Region "SFML Events"

    ''' <summary>
    ''' The enum code is stored as an integer so that -1 can mean "none". The value is overwritten
    ''' on each press, so only the latest key survives until PressedKey is read.
    ''' </summary>
    Private Sub Window_KeyPressed(sender As Object, e As KeyEventArgs) Handles Window.KeyPressed
        __pressedkey = CType(e.Code, Integer)
        RaiseEvent KeyPressed()
    End Sub
    ''' <summary>
    ''' Fills the release slot, separate from the press slot, with the same overwrite rule.
    ''' </summary>
    Private Sub Window_KeyReleased(sender As Object, e As KeyEventArgs) Handles Window.KeyReleased
        __releasedkey = CType(e.Code, Integer)
        RaiseEvent KeyReleased()
    End Sub
    ''' <summary>
    ''' Stores the button number for PressedMouseButton, replacing any unread button.
    ''' </summary>
    Private Sub Window_MouseButtonPressed(sender As Object, e As MouseButtonEventArgs) Handles Window.MouseButtonPressed
        __pressedmousebutton = CType(e.Button, Integer)
        RaiseEvent MouseButtonPressed()
    End Sub
    ''' <summary>
    ''' Stores the released button number for ReleasedMouseButton, replacing any unread one.
    ''' </summary>
    Private Sub Window_MouseButtonReleased(sender As Object, e As MouseButtonEventArgs) Handles Window.MouseButtonReleased
        __releasedmousebutton = CType(e.Button, Integer)
        RaiseEvent MouseButtonReleased()
    End Sub
    ''' <summary>
    ''' Handles a close request from the window itself. When AllowClosing is False, nothing happens
    ''' and the window stays open. Otherwise the script's Closed callback runs first, while the
    ''' window is still open, and then the window is closed.
    ''' </summary>
    Private Sub Window_Closed() Handles Window.Closed
        If __allowclose Then
            RaiseEvent Closed()
            Window.Close()
        End If
    End Sub
    ''' <summary>
    ''' A pad is registered only once, whatever its prior events. Setting the handled flag drops any
    ''' unread JoystickValue, but the last JoystickEvent string is left in place.
    ''' </summary>
    Private Sub Window_JoystickConnected(sender As Object, e As JoystickConnectEventArgs) Handles Window.JoystickConnected
        If Not __registeredjoysticks.Contains(CInt(e.JoystickId)) Then
            __registeredjoysticks.Add(CInt(e.JoystickId))
        End If
        __joystickid = CInt(e.JoystickId)
        __joystickvaluehandled = True
        RaiseEvent JoystickConnected()
    End Sub
    ''' <summary>
    ''' Removes the id if present and reports it through JoystickID. Any unread value is dropped,
    ''' just as on connect.
    ''' </summary>
    Private Sub Window_JoystickDisconnected(sender As Object, e As JoystickConnectEventArgs) Handles Window.JoystickDisconnected
        If __registeredjoysticks.Contains(CInt(e.JoystickId)) Then
            __registeredjoysticks.Remove(CInt(e.JoystickId))
        End If
        __joystickid = CInt(e.JoystickId)
        __joystickvaluehandled = True
        RaiseEvent JoystickDisconnected()
    End Sub
    ''' <summary>
    ''' A pad that sends input before any connect event is registered here. The button index is
    ''' stored plus one, so the first button reads as 1. Example: button 0 pressed on pad 2 gives
    ''' JoystickID 2, JoystickValue 1 and JoystickEvent "BP".
    ''' </summary>
    Private Sub Window_JoystickButtonPressed(sender As Object, e As JoystickButtonEventArgs) Handles Window.JoystickButtonPressed
        If Not __registeredjoysticks.Contains(CInt(e.JoystickId)) Then
            __registeredjoysticks.Add(CInt(e.JoystickId))
        End If
        __joystickvaluehandled = False
        __joystickid = CInt(e.JoystickId)
        __joystickvalue = CSng(e.Button + 1)
        __joystickevent = "BP"
        RaiseEvent JoystickButtonPressed()
    End Sub
    ''' <summary>
    ''' Same as a press but tagged "BR". A press and a release arriving before a read leave only the
    ''' release.
    ''' </summary>
    Private Sub Window_JoystickButtonReleased(sender As Object, e As JoystickButtonEventArgs) Handles Window.JoystickButtonReleased
        If Not __registeredjoysticks.Contains(CInt(e.JoystickId)) Then
            __registeredjoysticks.Add(CInt(e.JoystickId))
        End If
        __joystickvaluehandled = False
        __joystickid = CInt(e.JoystickId)
        __joystickvalue = CSng(e.Button + 1)
        __joystickevent = "BR"
        RaiseEvent JoystickButtonReleased()
    End Sub
    ''' <summary>
    ''' Stores the axis position as given and the axis enum name as the event string, such as "X". A
    ''' position of exactly 0 is still reported, because the handled flag is cleared.
    ''' </summary>
    Private Sub Window_JoystickMoved(sender As Object, e As JoystickMoveEventArgs) Handles Window.JoystickMoved
        If Not __registeredjoysticks.Contains(CInt(e.JoystickId)) Then
            __registeredjoysticks.Add(CInt(e.JoystickId))
        End If
        __joystickvaluehandled = False
        __joystickid = CInt(e.JoystickId)
        __joystickvalue = e.Position
        __joystickevent = e.Axis.ToString
        RaiseEvent JoystickMoved()
    End Sub
    ''' <summary>
    ''' No coordinates are kept; a callback reads MousePositionX and MousePositionY, which query the
    ''' window live.
    ''' </summary>
    Private Sub Window_MouseMoved(sender As Object, e As MouseMoveEventArgs) Handles Window.MouseMoved
        RaiseEvent MouseMoved()
    End Sub
    ''' <summary>
    ''' The wheel amount in the event arguments is not stored, so the callback learns only that the
    ''' wheel moved.
    ''' </summary>
    Private Sub Window_MouseWheelMoved(sender As Object, e As MouseWheelEventArgs) Handles Window.MouseWheelMoved
        RaiseEvent MouseWheelMoved()
    End Sub
    ''' <summary>
    ''' Raised with no data; pointer position can be read live through MousePositionX and
    ''' MousePositionY.
    ''' </summary>
    Private Sub Window_MouseEntered(sender As Object, e As EventArgs) Handles Window.MouseEntered
        RaiseEvent MouseEntered()
    End Sub
    ''' <summary>
    ''' Raised with no data, like MouseEntered.
    ''' </summary>
    Private Sub Window_MouseLeft(sender As Object, e As EventArgs) Handles Window.MouseLeft
        RaiseEvent MouseLeft()
    End Sub
    Private Sub Window_TextEntered(sender As Object, e As TextEventArgs) Handles Window.TextEntered
        ' Each character replaces the previous one, so typing several characters between reads
        ' leaves only the last in EnteredText.
        __enteredtext = e.Unicode
        RaiseEvent TextEntered()
    End Sub

#End Region

End Module
