' Stand-in for SFML.Net's SFML.Window namespace: vectors, video mode, styles, the input enums and
' the event arguments RenderWindow hands on from CSFML's events.
Imports System.Runtime.InteropServices

Namespace SFML.Window
    ''' <summary>
    ''' Only Close and Fullscreen exist in this stub. SFML.Net's Styles also has None, Titlebar,
    ''' Resize and Default.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector2f
        Public X As Single
        Public Y As Single
        Public Sub New(x As Single, y As Single)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector2i
        Public X As Integer
        Public Y As Integer
        Public Sub New(x As Integer, y As Integer)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure Vector2u
        Public X As UInteger
        Public Y As UInteger
        Public Sub New(x As UInteger, y As UInteger)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure VideoMode
        Public Width As UInteger
        Public Height As UInteger
        Public BitsPerPixel As UInteger
        Public Sub New(width As UInteger, height As UInteger)
            Me.Width = width : Me.Height = height : BitsPerPixel = 32
        End Sub
    End Structure

    ''' <summary>CSFML's style bits; Close gives a title bar with a close button.</summary>
    Public Enum Styles As UInteger
        Close = 4
        Fullscreen = 8
    End Enum

    Public NotInheritable Class Keyboard
        Public Enum Key
            Unknown = -1
            A
            B
            C
            D
            E
            F
            G
            H
            I
            J
            K
            L
            M
            N
            O
            P
            Q
            R
            S
            T
            U
            V
            W
            X
            Y
            Z
            Num0
            Num1
            Num2
            Num3
            Num4
            Num5
            Num6
            Num7
            Num8
            Num9
            Escape
            LControl
            LShift
            LAlt
            LSystem
            RControl
            RShift
            RAlt
            RSystem
            Menu
            LBracket
            RBracket
            SemiColon
            Comma
            Period
            Quote
            Slash
            BackSlash
            Tilde
            Equal
            Dash
            Space
            [Return]
            BackSpace
            Tab
            PageUp
            PageDown
            [End]
            Home
            Insert
            Delete
            Add
            Subtract
            Multiply
            Divide
            Left
            Right
            Up
            Down
            Numpad0
            Numpad1
            Numpad2
            Numpad3
            Numpad4
            Numpad5
            Numpad6
            Numpad7
            Numpad8
            Numpad9
            F1
            F2
            F3
            F4
            F5
            F6
            F7
            F8
            F9
            F10
            F11
            F12
            F13
            F14
            F15
            Pause
            KeyCount
        End Enum
    End Class

    Public NotInheritable Class Mouse
        Public Enum Button
            Left
            Right
            Middle
            XButton1
            XButton2
        End Enum
    End Class

    Public NotInheritable Class Joystick
        Public Enum Axis
            X
            Y
            Z
            R
            U
            V
            PovX
            PovY
        End Enum
    End Class

    Public Class KeyEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Only the key code is carried here. SFML.Net's KeyEventArgs also has Alt, Control, Shift
        ''' and System.
        ''' </summary>
        Public Code As Keyboard.Key
    End Class

    Public Class TextEventArgs
        Inherits EventArgs
        Public Unicode As String
    End Class

    Public Class MouseButtonEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' SFML.Net's MouseButtonEventArgs also carries the pointer's X and Y. This stub keeps only
        ''' the button.
        ''' </summary>
        Public Button As Mouse.Button
    End Class

    ''' <summary>
    ''' Empty in this stub, unlike SFML.Net, where it holds X and Y.
    ''' </summary>
    Public Class MouseMoveEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Empty here. SFML.Net's MouseWheelEventArgs carries Delta, X and Y.
    ''' </summary>
    Public Class MouseWheelEventArgs
        Inherits EventArgs
    End Class

    Public Class JoystickConnectEventArgs
        Inherits EventArgs
        Public JoystickId As UInteger
    End Class

    Public Class JoystickButtonEventArgs
        Inherits EventArgs
        Public JoystickId As UInteger
        Public Button As UInteger
    End Class

    Public Class JoystickMoveEventArgs
        Inherits EventArgs
        Public JoystickId As UInteger
        Public Axis As Joystick.Axis
        Public Position As Single
    End Class
End Namespace
