''' <summary>
''' Shared, process-wide lookup tables map Small Basic Primitive keys to SFML drawables and
''' System.Drawing images.
''' </summary>
Public Class Globals
    Public Shared Drawables As New Dictionary(Of Microsoft.SmallBasic.Library.Primitive, SFML.Graphics.Drawable)

    Public Shared Images As New Dictionary(Of Microsoft.SmallBasic.Library.Primitive, System.Drawing.Image)

End Class
