' Stand-in for SFML.Net's SFML.Graphics namespace: the window, the drawable kinds, fonts, textures
' and images this project uses, each a real CSFML 2.5 object.
Imports System.IO
Imports System.Runtime.InteropServices
Imports SFML.Window

Namespace SFML.Graphics
    <StructLayout(LayoutKind.Sequential)>
    Public Structure Color
        Public R As Byte
        Public G As Byte
        Public B As Byte
        Public A As Byte
        Public Sub New(r As Byte, g As Byte, b As Byte)
            Me.New(r, g, b, 255)
        End Sub
        Public Sub New(r As Byte, g As Byte, b As Byte, a As Byte)
            Me.R = r : Me.G = g : Me.B = b : Me.A = a
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure FloatRect
        Public Left As Single
        Public Top As Single
        Public Width As Single
        Public Height As Single

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfFloatRect_intersects(ByRef rect1 As FloatRect, ByRef rect2 As FloatRect, intersection As IntPtr) As Integer
        End Function

        Public Function Intersects(other As FloatRect) As Boolean
            Return sfFloatRect_intersects(Me, other, IntPtr.Zero) <> 0
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure IntRect
        Public Left As Integer
        Public Top As Integer
        Public Width As Integer
        Public Height As Integer

        Public Sub New(left As Integer, top As Integer, width As Integer, height As Integer)
            Me.Left = left : Me.Top = top : Me.Width = width : Me.Height = height
        End Sub
    End Structure

    Friend Module Csfml
        Public Const Graphics As String = "libcsfml-graphics.so.2.5"

        ''' <summary>A stream's whole content, read from its start.</summary>
        Public Function ReadAll(stream As Stream) As Byte()
            stream.Position = 0
            Using copy As New MemoryStream()
                stream.CopyTo(copy)
                Return copy.ToArray()
            End Using
        End Function

        ''' <summary>A string as the zero-terminated UTF-32 that CSFML's Unicode calls take.</summary>
        Public Function Utf32(text As String) As Integer()
            Dim codes As New System.Collections.Generic.List(Of Integer)
            For i As Integer = 0 To text.Length - 1
                codes.Add(Char.ConvertToUtf32(text, i))
                If Char.IsHighSurrogate(text(i)) Then i += 1
            Next
            codes.Add(0)
            Return codes.ToArray()
        End Function
    End Module

    ''' <summary>
    ''' SFML.Net's Drawable is an interface that any type can implement, but here it is a class
    ''' whose only member is Friend, so only the kinds in this stub can be drawn.
    ''' </summary>
    Public MustInherit Class Drawable
        Friend MustOverride Sub DrawOn(window As IntPtr)
    End Class

    ''' <summary>
    ''' A drawable whose CSFML functions all start with one prefix, such as sfSprite_setPosition.
    ''' </summary>
    Public MustInherit Class Transformable
        Inherits Drawable
        ''' <summary>
        ''' SFML.Net's objects free their native part on Dispose or when finalized; this class has
        ''' neither, and neither do Font, Image or Texture, so the CSFML object behind a handle is
        ''' never destroyed.
        ''' </summary>
        Friend ReadOnly Handle As IntPtr
        Private ReadOnly Kind As String

        Protected Sub New(kind As String)
            Me.Kind = kind
            Handle = Native.Fn(Of Native.Create)("graphics", "sf" & kind & "_create")()
        End Sub

        Friend Function Member(Of T As Class)(name As String) As T
            Return Native.Fn(Of T)("graphics", "sf" & Kind & "_" & name)
        End Function

        Friend Overrides Sub DrawOn(window As IntPtr)
            Native.Fn(Of Native.DrawOn)("graphics", "sfRenderWindow_draw" & Kind)(window, Handle, IntPtr.Zero)
        End Sub

        Public Property Origin As Vector2f
            Get
                Return Member(Of Native.GetVector)("getOrigin")(Handle)
            End Get
            Set(value As Vector2f)
                Member(Of Native.SetVector)("setOrigin")(Handle, value)
            End Set
        End Property

        Public Property Position As Vector2f
            Get
                Return Member(Of Native.GetVector)("getPosition")(Handle)
            End Get
            Set(value As Vector2f)
                Member(Of Native.SetVector)("setPosition")(Handle, value)
            End Set
        End Property

        Public Property Rotation As Single
            Get
                Return Member(Of Native.GetFloat)("getRotation")(Handle)
            End Get
            Set(value As Single)
                Member(Of Native.SetFloat)("setRotation")(Handle, value)
            End Set
        End Property

        Public Property Scale As Vector2f
            Get
                Return Member(Of Native.GetVector)("getScale")(Handle)
            End Get
            Set(value As Vector2f)
                Member(Of Native.SetVector)("setScale")(Handle, value)
            End Set
        End Property

        Public Function GetGlobalBounds() As FloatRect
            Return Member(Of Native.GetRect)("getGlobalBounds")(Handle)
        End Function
    End Class

    ''' <summary>A drawable with a texture: sprites and shapes, whose CSFML setTexture is alike.</summary>
    Public MustInherit Class Textured
        Inherits Transformable
        Private _texture As Texture

        Protected Sub New(kind As String)
            MyBase.New(kind)
        End Sub

        Public Property Texture As Texture
            Get
                Return _texture
            End Get
            Set(value As Texture)
                _texture = value
                ' Setting Nothing here fails on value.Handle, whereas SFML.Net passes a null
                ' pointer and the shape or sprite is left without a texture.
                Member(Of Native.SetTexture)("setTexture")(Handle, value.Handle, 0)
            End Set
        End Property

        ''' <summary>The part of the texture shown; setTexture sets it only for a first texture.</summary>
        Public WriteOnly Property TextureRect As IntRect
            Set(value As IntRect)
                Member(Of Native.SetIntRect)("setTextureRect")(Handle, value)
            End Set
        End Property
    End Class

    Public Class Sprite
        Inherits Textured

        Public Sub New(texture As Texture)
            MyBase.New("Sprite")
            Me.Texture = texture
        End Sub

        Public Property Color As Color
            Get
                Return Member(Of Native.GetColor)("getColor")(Handle)
            End Get
            Set(value As Color)
                Member(Of Native.SetColor)("setColor")(Handle, value)
            End Set
        End Property
    End Class

    Public MustInherit Class Shape
        Inherits Textured

        Protected Sub New(kind As String)
            MyBase.New(kind)
        End Sub

        Public Property FillColor As Color
            Get
                Return Member(Of Native.GetColor)("getFillColor")(Handle)
            End Get
            Set(value As Color)
                Member(Of Native.SetColor)("setFillColor")(Handle, value)
            End Set
        End Property

        Public Property OutlineColor As Color
            Get
                Return Member(Of Native.GetColor)("getOutlineColor")(Handle)
            End Get
            Set(value As Color)
                Member(Of Native.SetColor)("setOutlineColor")(Handle, value)
            End Set
        End Property
    End Class

    Public Class RectangleShape
        Inherits Shape

        Public Sub New(size As Vector2f)
            MyBase.New("RectangleShape")
            Me.Size = size
        End Sub

        Public Property Size As Vector2f
            Get
                Return Member(Of Native.GetVector)("getSize")(Handle)
            End Get
            Set(value As Vector2f)
                Member(Of Native.SetVector)("setSize")(Handle, value)
            End Set
        End Property
    End Class

    Public Class CircleShape
        Inherits Shape

        Public Sub New(radius As Single)
            MyBase.New("CircleShape")
            Me.Radius = radius
        End Sub

        Public Property Radius As Single
            Get
                Return Member(Of Native.GetFloat)("getRadius")(Handle)
            End Get
            Set(value As Single)
                Member(Of Native.SetFloat)("setRadius")(Handle, value)
            End Set
        End Property
    End Class

    Public Class Text
        Inherits Transformable
        Private _font As Font

        <DllImport(Csfml.Graphics)>
        Private Shared Sub sfText_setUnicodeString(text As IntPtr, value As Integer())
        End Sub

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfText_getUnicodeString(text As IntPtr) As IntPtr
        End Function

        Public Sub New(text As String, font As Font)
            MyBase.New("Text")
            Me.Font = font
            DisplayedString = text
        End Sub

        Public Property DisplayedString As String
            Get
                Dim codes As IntPtr = sfText_getUnicodeString(Handle)
                Dim text As New System.Text.StringBuilder
                Dim i As Integer = 0
                Do While Marshal.ReadInt32(codes, i * 4) <> 0
                    text.Append(Char.ConvertFromUtf32(Marshal.ReadInt32(codes, i * 4)))
                    i += 1
                Loop
                Return text.ToString()
            End Get
            Set(value As String)
                sfText_setUnicodeString(Handle, Utf32(value))
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                ' Setting Nothing here fails on value.Handle, whereas SFML.Net passes a null
                ' pointer to CSFML.
                Member(Of Native.SetPointer)("setFont")(Handle, value.Handle)
            End Set
        End Property

        Public Property CharacterSize As UInteger
            Get
                Return Member(Of Native.GetUInt)("getCharacterSize")(Handle)
            End Get
            Set(value As UInteger)
                Member(Of Native.SetUInt)("setCharacterSize")(Handle, value)
            End Set
        End Property

        Public Property Color As Color
            Get
                Return Member(Of Native.GetColor)("getFillColor")(Handle)
            End Get
            Set(value As Color)
                Member(Of Native.SetColor)("setFillColor")(Handle, value)
            End Set
        End Property
    End Class

    Public Class Font
        Friend ReadOnly Handle As IntPtr

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfFont_createFromFile(path As String) As IntPtr
        End Function

        Public Sub New(path As String)
            Handle = sfFont_createFromFile(path)
            ' When loading fails, this stub throws IOException, whereas SFML.Net throws its
            ' LoadingFailedException.
            If Handle = IntPtr.Zero Then Throw New IOException("Failed to load font from file " & path)
        End Sub
    End Class

    Public Class Image
        Friend ReadOnly Handle As IntPtr

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfImage_createFromMemory(data As Byte(), size As UIntPtr) As IntPtr
        End Function

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfImage_getSize(image As IntPtr) As Vector2u
        End Function

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfImage_getPixelsPtr(image As IntPtr) As IntPtr
        End Function

        Public Sub New(stream As Stream)
            Dim data As Byte() = ReadAll(stream)
            Handle = sfImage_createFromMemory(data, New UIntPtr(CUInt(data.Length)))
            ' This throws IOException, whereas SFML.Net throws LoadingFailedException.
            If Handle = IntPtr.Zero Then Throw New IOException("Failed to load image from stream")
        End Sub

        Public ReadOnly Property Size As Vector2u
            Get
                Return sfImage_getSize(Handle)
            End Get
        End Property

        ''' <summary>A copy of the RGBA pixels, row by row.</summary>
        Public ReadOnly Property Pixels As Byte()
            Get
                Dim copy(CInt(Size.X * Size.Y * 4) - 1) As Byte
                Marshal.Copy(sfImage_getPixelsPtr(Handle), copy, 0, copy.Length)
                Return copy
            End Get
        End Property
    End Class

    Public Class Texture
        Friend ReadOnly Handle As IntPtr

        <DllImport(Csfml.Graphics)>
        Private Shared Function sfTexture_createFromMemory(data As Byte(), size As UIntPtr, area As IntPtr) As IntPtr
        End Function

        Public Sub New(stream As Stream)
            Dim data As Byte() = ReadAll(stream)
            Handle = sfTexture_createFromMemory(data, New UIntPtr(CUInt(data.Length)), IntPtr.Zero)
            ' This throws IOException, whereas SFML.Net throws LoadingFailedException.
            If Handle = IntPtr.Zero Then Throw New IOException("Failed to create texture from stream")
        End Sub
    End Class
End Namespace
