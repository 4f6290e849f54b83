' Gives Small Basic programs functions that read, transform and draw on bitmaps held in the shared
' Images table, each looked up by name. Every function first checks that the name is a key of
' Images, then converts and range-checks its numeric arguments, then changes the stored bitmap in
' place, or, in Rescale, swaps in a new one. All failures land in one Catch: a missing image, a
' rejected argument or an exception from the drawing library. That Catch passes the exception and
' a label such as "Imaging.Rescale" to ThrowError and returns Logic.False. Drawing calls build
' their color the same way: a named color from Color.FromName whose alpha is replaced by the Alpha
' argument, 0 to 255.
Imports Microsoft.SmallBasic.Library

''' <summary>
''' The attribute marks the module so Small Basic programs can call its public functions as
''' Imaging.GetWidth and so on.
''' </summary>
<SmallBasicType()>
Public Module Imaging
    ''' <summary>
    '''Returns the width of the image. 
    ''' </summary>
    Public Function GetWidth(ByVal Name As Primitive) As Primitive
        ' The Try also covers the lookup, so the missing-image exception thrown below goes through
        ' the same Catch as any other failure.
        Try
            If Images.ContainsKey(Name) Then
                ' Width is in pixels and is read from the bitmap as it is now, so it reflects any
                ' earlier Rescale or 90° rotation.
                Return Images(Name).Width
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ' The Catch takes every exception type, including a failed CInt conversion or an error
            ' from the drawing library, and tags it with the public function's name so the report
            ' shows which call failed.
            ThrowError(ex, "Imaging.GetWidth")
            ' Reached only when ThrowError returns; the caller then receives false in place of a
            ' width.
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''See GetWidth but with height. 
    ''' </summary>
    Public Function GetHeight(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' After RotateClockwise or RotateCounterclockwise, width and height trade places,
                ' so a 200x100 image reports height 200 here.
                Return Images(Name).Height
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.GetHeight")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Flips the image horizontally. 
    ''' </summary>
    Public Function FlipHorizontally(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' RotateFlip changes the stored bitmap itself and keeps no copy, so flipping twice
                ' restores the original.
                Images(Name).RotateFlip(RotateFlipType.RotateNoneFlipX)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.FlipHorizontally")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Flips the image vertically. Works like 'Imaging.FlipHorizontally', so see that for furher information. 
    ''' </summary>
    Public Function FlipVertically(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' Rotate180FlipX turns the image upside down and then mirrors it back left to
                ' right, which together equals a top-to-bottom flip (RotateNoneFlipY).
                Images(Name).RotateFlip(RotateFlipType.Rotate180FlipX)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.FlipVertically")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''90° clockwise. 
    ''' </summary>
    Public Function RotateClockwise(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' A 90° turn swaps width and height: a 200x100 bitmap becomes 100x200, and the
                ' later bounds checks in SetPixel and GetPixel use the new size.
                Images(Name).RotateFlip(RotateFlipType.Rotate90FlipNone)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.RotateClockwise")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''90° counter-clockwise. 
    ''' </summary>
    Public Function RotateCounterclockwise(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' A 270° clockwise turn is the same as 90° counterclockwise, and the size swaps
                ' just as in RotateClockwise.
                Images(Name).RotateFlip(RotateFlipType.Rotate270FlipNone)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.RotateCounterclockwise")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''180° rotation. 
    ''' </summary>
    Public Function Rotate180(ByVal Name As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' Half a turn keeps width and height unchanged, and calling it twice returns the
                ' image to its starting orientation.
                Images(Name).RotateFlip(RotateFlipType.Rotate180FlipNone)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.Rotate180")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''This enlarges / shrinks the image to the given width and height. 
    ''' </summary>
    Public Function Rescale(ByVal Name As Primitive, ByVal Width As Primitive, ByVal Height As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' CInt rounds to the nearest integer, with halves going to the even number, so 0.4
                ' becomes 0 and is rejected, while 2.5 becomes 2.
                Dim w As Integer = CInt(Width)
                Dim h As Integer = CInt(Height)
                ' Width is tested first, so when both values are invalid only Width is reported.
                If w <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Width) & "' for parameter 'Width' is invalid!", "The parameter must be larger then zero.")
                ElseIf h <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Height) & "' for parameter 'Height' is invalid!", "The parameter must be larger then zero.")
                End If
                ' The old image is stretched to fill the new bitmap exactly, so the aspect ratio
                ' is not kept: a 100x50 image rescaled to 200x200 is stretched twice as much
                ' vertically as horizontally.
                Dim bmp = New Bitmap(w, h)
                Dim g = Graphics.FromImage(bmp)
                g.DrawImage(Images(Name), 0, 0, bmp.Width, bmp.Height)
                g.Dispose()
                ' The old bitmap is disposed only after it has been drawn onto the new one;
                ' disposing it first would leave DrawImage nothing to read.
                Images(Name).Dispose()
                ' The name stays the same, so every later call with this name works on the
                ' rescaled bitmap.
                Images(Name) = bmp
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.Rescale")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Draws a line.
    ''' </summary>
    Public Function DrawLine(ByVal Name As Primitive, ByVal StartX As Primitive, ByVal StartY As Primitive, ByVal EndX As Primitive, ByVal EndY As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim sx As Integer = CInt(StartX)
                Dim sy As Integer = CInt(StartY)
                Dim ex As Integer = CInt(EndX)
                Dim ey As Integer = CInt(EndY)
                ' Alpha goes through CInt, so 255.4 rounds to 255 and passes, while 255.6 rounds
                ' to 256 and is rejected.
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    ' FromName supplies red, green and blue from a known color name, and FromArgb
                    ' then replaces only the alpha. A name it does not recognise has all channels
                    ' zero, so the shape comes out black at the given alpha.
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                ' The Graphics draws straight onto the stored bitmap, so the line stays part of
                ' the image after this call.
                Dim g = Graphics.FromImage(Images(Name))
                ' A Pen built from a brush is one pixel wide. Start and end points outside the
                ' image are not rejected; the part beyond the edges is clipped.
                Using b As New Drawing.SolidBrush(c), p As New Pen(b)
                    g.DrawLine(p, sx, sy, ex, ey)
                End Using
                g.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawLine")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws a rectangle. 
    ''' </summary>
    Public Function DrawRectangle(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Width As Primitive, ByVal Height As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' Unlike Width and Height, X and Y are not range-checked, so a rectangle partly or
                ' wholly outside the image is clipped.
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                Dim w As Integer = CInt(Width)
                Dim h As Integer = CInt(Height)
                If w <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Width) & "' for parameter 'Width' is invalid!", "The parameter must be larger then zero.")
                ElseIf h <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Height) & "' for parameter 'Height' is invalid!", "The parameter must be larger then zero.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                Dim g = Graphics.FromImage(Images(Name))
                Using b As New Drawing.SolidBrush(c), p As New Pen(b)
                    ' With a one-pixel pen the outline covers both edge columns and both edge
                    ' rows, so it spans w+1 by h+1 pixels: X=10 with Width=5 touches columns 10 to
                    ' 15.
                    g.DrawRectangle(p, x_, y_, w, h)
                End Using
                g.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawRectangle")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws a solid rectangle. 
    ''' </summary>
    Public Function DrawSolidRectangle(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Width As Primitive, ByVal Height As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                Dim w As Integer = CInt(Width)
                Dim h As Integer = CInt(Height)
                If w <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Width) & "' for parameter 'Width' is invalid!", "The parameter must be larger then zero.")
                ElseIf h <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Height) & "' for parameter 'Height' is invalid!", "The parameter must be larger then zero.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                Dim g = Graphics.FromImage(Images(Name))
                Using b As New Drawing.SolidBrush(c)
                    ' A fill covers exactly w by h pixels, so X=10 with Width=5 fills columns 10
                    ' to 14, one column fewer than the DrawRectangle outline of the same size.
                    g.FillRectangle(b, x_, y_, w, h)
                End Using
                g.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawSolidRectangle")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws a ellipse. 
    ''' </summary>
    Public Function DrawEllipse(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Width As Primitive, ByVal Height As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                Dim w As Integer = CInt(Width)
                Dim h As Integer = CInt(Height)
                If w <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Width) & "' for parameter 'Width' is invalid!", "The parameter must be larger then zero.")
                ElseIf h <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Height) & "' for parameter 'Height' is invalid!", "The parameter must be larger then zero.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                Dim g = Graphics.FromImage(Images(Name))
                Using b As New Drawing.SolidBrush(c), p As New Pen(b)
                    ' The ellipse is fitted into the box whose corner is at X, Y with the given
                    ' width and height; equal Width and Height give a circle.
                    g.DrawEllipse(p, x_, y_, w, h)
                End Using
                g.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawEllipse")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws a solid ellipse. 
    ''' </summary>
    Public Function DrawSolidEllipse(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Width As Primitive, ByVal Height As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                Dim w As Integer = CInt(Width)
                Dim h As Integer = CInt(Height)
                If w <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Width) & "' for parameter 'Width' is invalid!", "The parameter must be larger then zero.")
                ElseIf h <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Height) & "' for parameter 'Height' is invalid!", "The parameter must be larger then zero.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                Dim g = Graphics.FromImage(Images(Name))
                Using b As New Drawing.SolidBrush(c)
                    ' Filling needs only the brush, so unlike DrawEllipse no Pen is created.
                    g.FillEllipse(b, x_, y_, w, h)
                End Using
                g.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawSolidEllipse")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws a text with the specific font, character size, as well as color and transperancy. 
    ''' </summary>
    Public Function DrawText(ByVal Name As Primitive, ByVal Text As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Font As Primitive, ByVal CharacterSize As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                ' CSng keeps fractions, so a size such as 10.5 is used as given, unlike the
                ' integer coordinates.
                Dim cs As Single = CSng(CharacterSize)
                If cs <= 0 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(CharacterSize) & "' for parameter 'CharacterSize' is invalid!", "The parameter must be larger then zero.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                Dim f As Drawing.Font
                Dim fontPath As String = CStr(Font)
                Dim g As Graphics
                Dim pfc As New Drawing.Text.PrivateFontCollection
                ' The program's own font lookup is tried before the system one; whichever matches,
                ' its file path is loaded into the private collection.
                If FontResolver.FontExists(fontPath) Then
                    pfc.AddFontFile(FontResolver.GetFontPath(fontPath))
                ElseIf FontResolver.SystemFontExists(fontPath) Then
                    pfc.AddFontFile(FontResolver.GetSystemFontPath(fontPath))
                Else
                    Throw New UserCausedException(UserExceptionCause.FontNotFound, "The Font '" & CStr(Font) & "' isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
                End If
                ' Families(0) takes the first family in the loaded file. The size is in points, so
                ' its pixel height depends on the bitmap's resolution: at 96 DPI, 12 points is 16
                ' pixels.
                f = New Drawing.Font(pfc.Families(0), cs, GraphicsUnit.Point)

                g = Graphics.FromImage(Images(Name))
                ' Antialiasing is set before DrawString so that the glyph edges are smoothed
                ' against what is already in the image.
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                Using b As New Drawing.SolidBrush(c)
                    ' X and Y give the top-left corner of the text; text running past the image
                    ' edges is clipped.
                    g.DrawString(CStr(Text), f, b, x_, y_)
                End Using
                g.Dispose()
                ' The font's family lives in pfc, so pfc is released only after the font.
                f.Dispose()
                pfc.Dispose()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawText")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Draws an image to another image. Make sure that the soure image fits into the target image. 
    ''' </summary>
    Public Function DrawImage(ByVal Name As Primitive, ByVal SourceName As Primitive, ByVal X As Primitive, ByVal Y As Primitive) As Primitive
        Try
            ' The target is checked before the source, so when both names are missing only the
            ' target is reported.
            If Images.ContainsKey(Name) Then
                If Images.ContainsKey(SourceName) Then
                    Dim x_ As Integer = CInt(X)
                    ' X and Y place the source's top-left corner on the target; negative values
                    ' are accepted and shift the source partly off the left or top edge.
                    Dim y_ As Integer = CInt(Y)
                    Dim g = Graphics.FromImage(Images(Name))
                    ' The source is drawn at its size in pixels, whatever its DPI. Any part past
                    ' the target's edges is clipped without an error.
                    g.DrawImage(Images(SourceName), x_, y_, Images(SourceName).Width, Images(SourceName).Height)
                    ' Only the target changes; the source bitmap stays in Images as it was.
                    g.Dispose()
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(SourceName) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.DrawImage")
            Return Logic.False
        End Try
    End Function


    ''' <summary>
    '''Sets the pixel at the given position to the given color and transparency. 
    ''' </summary>
    Public Function SetPixel(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive, ByVal Color As Primitive, ByVal Alpha As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' The bounds come from the bitmap's current size, so they follow any earlier
                ' rotation or Rescale.
                Dim w As Integer = Images(Name).Width
                Dim h As Integer = Images(Name).Height
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                ' Valid X runs from 0 to width minus 1: on a 100-pixel-wide image, 99 passes and
                ' 100 is rejected. CInt rounding happens first, so 99.6 becomes 100 and fails.
                If x_ < 0 Or x_ >= w Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(X) & "' for parameter 'X' is invalid!", "The parameter must be larger or equal zero and smaller then the width of the image.")
                ElseIf y_ < 0 Or y_ >= h Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Y) & "' for parameter 'Y' is invalid!", "The parameter must be larger or equal zero and smaller then the height of the image.")
                End If
                Dim a As Integer = CInt(Alpha)
                Dim c As Color
                If a < 0 Or a > 255 Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Alpha) & "' for parameter 'Alpha' is invalid!", "The parameter must be positive and not be larger then 255.")
                Else
                    c = System.Drawing.Color.FromArgb(a, System.Drawing.Color.FromName(CStr(Color)))
                End If
                ' bmp refers to the bitmap stored under Name, so setting the pixel changes that
                ' image directly.
                Dim bmp As Bitmap = Images(Name)
                ' Bitmap.SetPixel throws on images with an indexed pixel format, and that
                ' exception reaches the same Catch as the checks above.
                bmp.SetPixel(x_, y_, c)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.SetPixel")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Returns the color of the pixel at the given position. 
    ''' </summary>
    Public Function GetPixel(ByVal Name As Primitive, ByVal X As Primitive, ByVal Y As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                Dim w As Integer = Images(Name).Width
                Dim h As Integer = Images(Name).Height
                Dim x_ As Integer = CInt(X)
                Dim y_ As Integer = CInt(Y)
                ' The bounds are the same as in SetPixel: after CInt rounding, X must be from 0 to
                ' width minus 1 and Y from 0 to height minus 1.
                If x_ < 0 Or x_ >= w Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(X) & "' for parameter 'X' is invalid!", "The parameter must be larger or equal zero and smaller then the width of the image.")
                ElseIf y_ < 0 Or y_ >= h Then
                    Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Value '" & CStr(Y) & "' for parameter 'Y' is invalid!", "The parameter must be larger or equal zero and smaller then the height of the image.")
                End If
                Dim bmp As Bitmap = Images(Name)
                ' The pixel's full color, alpha included, is handed to
                ' ColorNameFinder.GetNearestName, and its result is returned in place of the raw
                ' ARGB value.
                Dim c As Color = bmp.GetPixel(x_, y_)
                Return ColorNameFinder.GetNearestName(c)
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.GetPixel")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    '''Makes the given color transperant. 
    ''' </summary>
    Public Function MakeColorTransparent(ByVal Name As Primitive, ByVal Color As Primitive) As Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' There is no Alpha parameter here: the color comes straight from FromName,
                ' unchanged.
                Dim c As Color = System.Drawing.Color.FromName(CStr(Color))
                Dim bmp As Bitmap = Images(Name)
                ' MakeTransparent alters the stored bitmap, so the matching pixels stay
                ' transparent for all later drawing and reads under this name.
                bmp.MakeTransparent(c)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & CStr(Name) & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            ThrowError(ex, "Imaging.MakeColorTransparent")
            Return Logic.False
        End Try
    End Function

End Module
