' Exposes a Small Basic API for creating, changing, querying and colliding named 2D objects drawn
' with SFML: sprites, texts, rectangles and circles. Every object lives in the shared Drawables
' dictionary under the name the user gives it. Sprites and image-backed shapes take their pixels
' from the shared Images dictionary: the stored image is written out as PNG bytes, which SFML
' loads as a texture. Each function first looks the name up, then picks a branch by the object's
' runtime SFML type. Every failure, whether a user mistake or a conversion error, becomes an
' exception that the Catch hands to Errors.ThrowError, after which the function returns
' Logic.False. Objects must be created with one of the Add functions before any setter or getter
' can reach them, and a name can belong to only one object of any kind.
Imports System.Drawing.Imaging
Imports System.IO
Imports SFML.Graphics
Imports SFML.Window
Imports Microsoft.SmallBasic.Library

''' <summary>
''' Marks the module so that Small Basic programs can call its public functions as GraphicObjects
''' operations.
''' </summary>
<SmallBasicType()>
Public Module GraphicObjects

    ''' <summary>
    ''' Creates a Sprite under Name from the image stored as ImageName and returns Logic.True. A
    ''' taken name or a missing image is raised as a UserCausedException, so Drawables is changed
    ''' only after both checks pass. The sprite's texture is built from a snapshot of the image's
    ''' pixels, so later changes to that image don't reach the sprite until SetImage is called
    ''' again.
    ''' </summary>
    Public Function AddSprite(Name As Primitive, ImageName As Primitive) As Primitive
        Try
            If Not Drawables.ContainsKey(Name) Then
                If Images.ContainsKey(ImageName) Then
                    ' The image is serialized as PNG into memory, which keeps its alpha channel
                    ' and gives SFML's Texture loader a format it reads. Rewinding to position 0
                    ' is needed because Save leaves the stream at its end, and the texture would
                    ' otherwise start reading there and find no data.
                    Dim Stream As New MemoryStream
                    Images(ImageName).Save(Stream, ImageFormat.Png)
                    Stream.Position = 0
                    Drawables.Add(Name, New Sprite(New Texture(Stream)))
                    ' The texture has already read all the bytes while it was being constructed,
                    ' so the stream can be closed once the sprite is stored.
                    Stream.Close()
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & ImageName & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectExistsAlready, "A Sprite with the Name '" & Name & "' exists already!", "None")
            End If
        Catch ex As Exception
            ' Every exception raised inside the Try ends here: the UserCausedExceptions above, a
            ' texture that fails to load, or a failed conversion. Once Errors.ThrowError, given a
            ' label naming the function, has run, the caller gets Logic.False instead of the
            ' exception.
            Errors.ThrowError(ex, "GraphicObjects.AddSprite")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Creates a Text with an empty string under Name, using the named font. Font names are looked
    ''' up in FontResolver's own set first and among installed system fonts second, so a name known
    ''' to both loads from GetFontPath. Each call loads a new Font object from the file path it
    ''' resolves.
    ''' </summary>
    Public Function AddText(Name As Primitive, Font As Primitive) As Primitive
        Try
            If Not Drawables.ContainsKey(Name) Then
                If FontResolver.FontExists(Font) Then
                    Drawables.Add(Name, New Text(String.Empty, New Font(FontResolver.GetFontPath(Font))))
                ElseIf FontResolver.SystemFontExists(Font) Then
                    Drawables.Add(Name, New Text(String.Empty, New Font(FontResolver.GetSystemFontPath(Font))))
                Else
                    Throw New UserCausedException(UserExceptionCause.ResourceNotFound, "The Font isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
                End If
                ' Reached only after one of the two Add calls has run, because the remaining
                ' branch throws.
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectExistsAlready, "A Text with the Name '" & Name & "' exists already!", "None")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.AddText")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Creates a RectangleShape of the given size, positioned at (0, 0) with its origin at its
    ''' top-left corner. Width and Height pass through CInt before they become floats, so a
    ''' fractional size given here is stored as a whole number. SetWidth and SetHeight use CSng and
    ''' so keep fractions.
    ''' </summary>
    Public Function AddRectangle(Name As Primitive, Width As Primitive, Height As Primitive) As Primitive
        Try
            If Not Drawables.ContainsKey(Name) Then
                Drawables.Add(Name, New RectangleShape(New Vector2f(CInt(Width), CInt(Height))))
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectExistsAlready, "A Rectangle with the Name '" & Name & "' exists already!", "None")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.AddRectangle")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Creates a CircleShape whose local bounding box spans 0 to 2 × radius on each axis. For
    ''' example, a radius of 10 covers a 20 by 20 area, and that is the size GetWidth, GetHeight and
    ''' the collision tests see. The radius passes through CInt here, while SetRadius keeps
    ''' fractions.
    ''' </summary>
    Public Function AddCircle(Name As Primitive, Radius As Primitive) As Primitive
        Try
            If Not Drawables.ContainsKey(Name) Then
                Drawables.Add(Name, New CircleShape(CInt(Radius)))
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectExistsAlready, "A Circle with the Name '" & Name & "' exists already!", "None")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.AddCircle")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Frees the name so that any Add function can use it again. Removing an unknown name is
    ''' reported as an error rather than ignored.
    ''' </summary>
    Public Function RemoveObject(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                Drawables.Remove(Name)
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.Remove")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Answers without reporting an error for unknown names, which makes it the way to test a name
    ''' before calling functions that report missing objects. The Boolean result is converted to a
    ''' Small Basic Primitive.
    ''' </summary>
    Public Function Exists(Name As Primitive) As Primitive
        Try
            Return Drawables.ContainsKey(Name)
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.Exists")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the texture of a Sprite, Rectangle or Circle with the image stored as ImageName;
    ''' Text objects and any other kind are rejected. The checks run in the order object, image,
    ''' type. So a missing object is reported before a missing image, and a missing image is
    ''' reported before a wrong object kind.
    ''' </summary>
    Public Function SetImage(Name As Primitive, ImageName As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If Images.ContainsKey(ImageName) Then
                    If TypeOf Drawables(Name) Is Sprite Then
                        Dim Stream As New MemoryStream
                        Images(ImageName).Save(Stream, ImageFormat.Png)
                        Stream.Position = 0
                        ' A texture keeps its size, so the object gets a new one from the image, and
                        ' the rectangle shown is set to the image's size.
                        CType(Drawables(Name), Sprite).Texture = New Texture(Stream)
                        ' For example, a sprite that showed a 64 by 64 image and is given a 32 by
                        ' 16 image would otherwise still ask for a 64 by 64 area of its new
                        ' texture.
                        CType(Drawables(Name), Sprite).TextureRect = New IntRect(0, 0, Images(ImageName).Width, Images(ImageName).Height)
                    ElseIf TypeOf Drawables(Name) Is Shape Then
                        Dim Stream As New MemoryStream
                        Images(ImageName).Save(Stream, ImageFormat.Png)
                        Stream.Position = 0
                        CType(Drawables(Name), Shape).Texture = New Texture(Stream)
                        CType(Drawables(Name), Shape).TextureRect = New IntRect(0, 0, Images(ImageName).Width, Images(ImageName).Height)
                    Else
                        Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Sprite, a Circle or a Rectangle!", "None")
                    End If
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" & ImageName & "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetImage")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Sets only the X part of the origin, the local point that Position places and around which
    ''' rotation and scaling happen. Vector2f is a value type returned by the property, so its X
    ''' can't be assigned in place. A new vector is built from the new X and the current Y instead;
    ''' for example, origin (5, 8) with OrginX 20 becomes (20, 8).
    ''' </summary>
    Public Function SetOrginX(Name As Primitive, OrginX As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    CType(Drawables(Name), Text).Origin = New Vector2f(CSng(OrginX), CType(Drawables(Name), Text).Origin.Y)
                ElseIf TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Origin = New Vector2f(CSng(OrginX), CType(Drawables(Name), Transformable).Origin.Y)
                Else
                    ' Objects that aren't Transformable are reported as an InvalidCastException
                    ' rather than as a UserCausedException.
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetOrginX")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the X part of the origin as a number. When the name is missing or the object isn't
    ''' Transformable, the caller gets Logic.False instead of a number.
    ''' </summary>
    Public Function GetOrginX(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Origin.X
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetOrginX")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Works like SetOrginX but for the Y part, keeping the current X; for example, origin (5, 8)
    ''' with OrginY 3 becomes (5, 3).
    ''' </summary>
    Public Function SetOrginY(Name As Primitive, OrginY As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    CType(Drawables(Name), Text).Origin = New Vector2f(CType(Drawables(Name), Text).Origin.X, CSng(OrginY))
                ElseIf TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Origin = New Vector2f(CType(Drawables(Name), Transformable).Origin.X, CSng(OrginY))
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetOrginY")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the Y part of the origin, or Logic.False when the lookup or the type check fails.
    ''' </summary>
    Public Function GetOrginY(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Origin.Y
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetOrginY")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Moves the object horizontally by replacing the X of its position, which is where its origin
    ''' lands in the window; Y is read back and kept. For example, an object at (10, 40) given X 100
    ''' ends at (100, 40). With origin (20, 0) and no scale or rotation, its left edge then sits at
    ''' 80.
    ''' </summary>
    Public Function SetPositionX(Name As Primitive, X As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Position = New Vector2f(CSng(X), CType(Drawables(Name), Transformable).Position.Y)
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetPositionX")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces only the Y of the position, keeping X; for example, (10, 40) given Y 5 becomes (10,
    ''' 5).
    ''' </summary>
    Public Function SetPositionY(Name As Primitive, Y As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Position = New Vector2f(CType(Drawables(Name), Transformable).Position.X, CSng(Y))
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetPositionY")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the X of the stored position, which is where the origin point sits. This is the left
    ''' edge only when the origin's X is 0 and the object isn't rotated.
    ''' </summary>
    Public Function GetPositionX(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Position.X
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetPositionX")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the Y of the stored position, which is measured at the origin point rather than at
    ''' the object's top edge.
    ''' </summary>
    Public Function GetPositionY(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Position.Y
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetPositionY")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the rotation in degrees, as the SFML object stores it.
    ''' </summary>
    Public Function GetRotation(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Rotation
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetRotation")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Sets the angle in degrees around the object's origin. The new angle replaces the current one
    ''' rather than adding to it, so turning an object step by step needs GetRotation plus the step.
    ''' </summary>
    Public Function SetRotation(Name As Primitive, Rotation As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Rotation = CSng(Rotation)
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetRotation")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the horizontal scale factor, which is 1 for an object that has never been scaled.
    ''' </summary>
    Public Function GetScaleWidth(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Scale.X
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetScaleWidth")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the vertical scale factor, which is 1 for an object that has never been scaled.
    ''' </summary>
    Public Function GetScaleHeight(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    Return CType(Drawables(Name), Transformable).Scale.Y
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetScaleHeight")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the X scale factor and keeps the Y factor. The factor multiplies the drawn size: a
    ''' sprite from a 50 pixel wide image with factor 2 is drawn 100 wide, and GetWidth then reports
    ''' 100 for it. A negative factor mirrors the object.
    ''' </summary>
    Public Function SetScaleWidth(Name As Primitive, Scale As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Scale = New Vector2f(CSng(Scale), CType(Drawables(Name), Transformable).Scale.Y)
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetScaleWidth")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the Y scale factor and keeps the X factor; for example, scale (2, 1) with Scale 3
    ''' becomes (2, 3).
    ''' </summary>
    Public Function SetScaleHeight(Name As Primitive, Scale As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Transformable Then
                    CType(Drawables(Name), Transformable).Scale = New Vector2f(CType(Drawables(Name), Transformable).Scale.X, CSng(Scale))
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetScaleHeight")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the circle's radius as stored, unaffected by scale; objects other than circles are
    ''' rejected.
    ''' </summary>
    Public Function GetRadius(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is CircleShape Then
                    Return CType(Drawables(Name), CircleShape).Radius
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Circle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetRadius")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' CSng keeps fractional radii here. The local box still spans 0 to 2 × radius, so with the
    ''' default origin the circle grows away from its top-left corner. For example, at position (0,
    ''' 0) a change of radius from 10 to 20 moves the centre from (10, 10) to (20, 20).
    ''' </summary>
    Public Function SetRadius(Name As Primitive, Radius As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is CircleShape Then
                    CType(Drawables(Name), CircleShape).Radius = CSng(Radius)
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Circle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetRadius")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Rectangles report their Size.X as set, ignoring scale and rotation. Sprites, circles and
    ''' texts report the width of their global bounds, which include scale, rotation and any
    ''' outline. For example, a 100 wide rectangle with width scale 2 returns 100, while a sprite
    ''' from a 100 wide image with the same scale returns 200.
    ''' </summary>
    Public Function GetWidth(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is RectangleShape Then
                    Return CType(Drawables(Name), RectangleShape).Size.X
                ElseIf TypeOf Drawables(Name) Is Sprite Then
                    Return CType(Drawables(Name), Sprite).GetGlobalBounds.Width
                ElseIf TypeOf Drawables(Name) Is CircleShape Then
                    Return CType(Drawables(Name), Shape).GetGlobalBounds.Width
                ElseIf TypeOf Drawables(Name) Is Text Then
                    Return CType(Drawables(Name), Text).GetGlobalBounds.Width
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetWidth")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as GetWidth for the vertical size, converting each float to a
    ''' Primitive explicitly. Because rotated objects report their bounding box, a sprite from a 100
    ''' by 20 image rotated by 90 degrees reports a height of 100.
    ''' </summary>
    Public Function GetHeight(Name As Primitive)
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is RectangleShape Then
                    Return CType(CType(Drawables(Name), RectangleShape).Size.Y, Primitive)
                ElseIf TypeOf Drawables(Name) Is Sprite Then
                    Return CType(CType(Drawables(Name), Sprite).GetGlobalBounds.Height, Primitive)
                ElseIf TypeOf Drawables(Name) Is CircleShape Then
                    Return CType(CType(Drawables(Name), Shape).GetGlobalBounds.Height, Primitive)
                ElseIf TypeOf Drawables(Name) Is Text Then
                    Return CType(CType(Drawables(Name), Text).GetGlobalBounds.Height, Primitive)
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetHeight")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Only rectangles can be resized this way; sprites and circles change size through their scale
    ''' or SetRadius. The current height is read back and kept, and the float conversion keeps
    ''' fractions.
    ''' </summary>
    Public Function SetWidth(Name As Primitive, Width As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is RectangleShape Then
                    CType(Drawables(Name), RectangleShape).Size = New Vector2f(CSng(Width), CType(Drawables(Name), RectangleShape).Size.Y)
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Rectangle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetWidth")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces a rectangle's height and keeps its width, so a 100 by 50 rectangle given Height 20
    ''' becomes 100 by 20.
    ''' </summary>
    Public Function SetHeight(Name As Primitive, Height As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is RectangleShape Then
                    CType(Drawables(Name), RectangleShape).Size = New Vector2f(CType(Drawables(Name), RectangleShape).Size.X, CSng(Height))
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Rectangle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetHeight")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the string the Text displays, which is empty for a Text just created by AddText.
    ''' </summary>
    Public Function GetText(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    Return CType(Drawables(Name), Text).DisplayedString
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Text!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetText")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole displayed string. The sizes that GetWidth, GetHeight and the collision
    ''' tests see follow the new string, because they come from the text's bounds.
    ''' </summary>
    Public Function SetText(Name As Primitive, Text As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    CType(Drawables(Name), Text).DisplayedString = CType(Text, String)
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Text!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetText")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns the glyph size in pixels, an unsigned integer converted to a Small Basic number.
    ''' </summary>
    Public Function GetCharacterSize(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    Return CType(Drawables(Name), Text).CharacterSize
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Text!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetCharacterSize")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' The conversion to UInteger fails for a negative size, and that failure is reported through
    ''' the Catch. Changing the size changes the text's bounds and therefore what the width, height
    ''' and collision functions see.
    ''' </summary>
    Public Function SetCharacterSize(Name As Primitive, Size As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    CType(Drawables(Name), Text).CharacterSize = CType(Size, UInteger)
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Text!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetCharacterSize")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Swaps the font of an existing Text, using the same lookup order as AddText. The name is
    ''' converted to a String once and reused for both lookups, and a new Font is loaded from the
    ''' resolved path on each call.
    ''' </summary>
    Public Function SetFont(Name As Primitive, Font As Primitive)
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Text Then
                    Dim FontName As String = CStr(Font)
                    If FontResolver.FontExists(FontName) Then
                        CType(Drawables(Name), Text).Font = New Font(FontResolver.GetFontPath(FontName))
                    ElseIf FontResolver.SystemFontExists(FontName) Then
                        CType(Drawables(Name), Text).Font = New Font(FontResolver.GetSystemFontPath(FontName))
                    Else
                        Throw New UserCausedException(UserExceptionCause.FontNotFound, "The Font '" & Font & "' isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
                    End If
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Text!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetFont")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Turns a color name into red, green and blue through System.Drawing.Color.FromName and pairs
    ''' them with Alpha. An unknown name yields 0 for red, green and blue, so the object turns black
    ''' at the given alpha rather than failing. Sprites get the color as a tint multiplied into
    ''' their texture, shapes as their fill, and texts as their glyph color. For example, Red with
    ''' alpha 128 gives (255, 0, 0, 128), while an alpha outside 0 to 255 fails in CByte.
    ''' </summary>
    Public Function SetColor(Name As Primitive, Color As Primitive, Alpha As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                Dim NewColor As System.Drawing.Color = System.Drawing.Color.FromName(CType(Color, String))
                If TypeOf Drawables(Name) Is Sprite Then
                    CType(Drawables(Name), Sprite).Color = New Color(NewColor.R, NewColor.G, NewColor.B, CByte(Alpha))
                ElseIf TypeOf Drawables(Name) Is Shape Then
                    CType(Drawables(Name), Shape).FillColor = New Color(NewColor.R, NewColor.G, NewColor.B, CByte(Alpha))
                ElseIf TypeOf Drawables(Name) Is Text Then
                    CType(Drawables(Name), Text).Color = New Color(NewColor.R, NewColor.G, NewColor.B, CByte(Alpha))
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetColor")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns a name, not color components. The stored red, green and blue go to
    ''' ColorNameFinder.GetNearestName, and FromArgb with three values builds an opaque color, so
    ''' any alpha set earlier is not reflected. A color set with alpha 128 therefore reads back the
    ''' same way as one with alpha 255.
    ''' </summary>
    Public Function GetColor(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Sprite Then
                    Dim Color As Color = CType(Drawables(Name), Sprite).Color
                    Return ColorNameFinder.GetNearestName(System.Drawing.Color.FromArgb(Color.R, Color.G, Color.B))
                ElseIf TypeOf Drawables(Name) Is Shape Then
                    Dim Color As Color = CType(Drawables(Name), Shape).FillColor
                    Return ColorNameFinder.GetNearestName(System.Drawing.Color.FromArgb(Color.R, Color.G, Color.B))
                ElseIf TypeOf Drawables(Name) Is Text Then
                    Dim Color As Color = CType(Drawables(Name), Text).Color
                    Return ColorNameFinder.GetNearestName(System.Drawing.Color.FromArgb(Color.R, Color.G, Color.B))
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetColor")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Accepts only rectangles and circles. The outline is drawn only where a shape has an outline
    ''' thickness, which none of these functions sets. Unknown color names and out-of-range alpha
    ''' values behave as in SetColor.
    ''' </summary>
    Public Function SetOutlineColor(Name As Primitive, Color As Primitive, Alpha As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Shape Then
                    Dim NewColor As System.Drawing.Color = System.Drawing.Color.FromName(CType(Color, String))
                    CType(Drawables(Name), Shape).OutlineColor = New Color(NewColor.R, NewColor.G, NewColor.B, CByte(Alpha))
                    Return Logic.True
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Rectangle or a Circle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.SetOutlineColor")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Maps the outline's red, green and blue to a name in the same way GetColor does, leaving
    ''' alpha out.
    ''' </summary>
    Public Function GetOutlineColor(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                If TypeOf Drawables(Name) Is Shape Then
                    Dim Color As Color = CType(Drawables(Name), Shape).OutlineColor
                    Return ColorNameFinder.GetNearestName(System.Drawing.Color.FromArgb(Color.R, Color.G, Color.B))
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectTypeInvalid, "The Object '" & Name & "' isn't a Rectangle or a Circle!", "None")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetOutlineColor")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Tests whether the axis-aligned bounding rectangles of two objects overlap, so circles and
    ''' rotated objects collide as their boxes. For example, circles of radius 10 at positions (0,
    ''' 0) and (18, 18) have boxes spanning 0–20 and 18–38 on each axis, which overlap. Yet their
    ''' centres are about 25.5 apart, more than the 20 at which the circles themselves would touch.
    ''' Boxes that only share an edge don't count as overlapping.
    ''' </summary>
    Public Function GetCollision(Name1 As Primitive, Name2 As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name1) Then
                If Drawables.ContainsKey(Name2) Then
                    Dim Obj1 As FloatRect
                    If TypeOf Drawables(Name1) Is Sprite Then
                        Obj1 = CType(Drawables(Name1), Sprite).GetGlobalBounds
                    ElseIf TypeOf Drawables(Name1) Is Shape Then
                        Obj1 = CType(Drawables(Name1), Shape).GetGlobalBounds
                    ElseIf TypeOf Drawables(Name1) Is Text Then
                        Obj1 = CType(Drawables(Name1), Text).GetGlobalBounds
                    Else
                        Throw New InvalidCastException("The Object 1 (" & Name1 & ") isn't castable!")
                    End If
                    Dim Obj2 As FloatRect
                    If TypeOf Drawables(Name2) Is Sprite Then
                        Obj2 = CType(Drawables(Name2), Sprite).GetGlobalBounds
                    ElseIf TypeOf Drawables(Name2) Is Shape Then
                        Obj2 = CType(Drawables(Name2), Shape).GetGlobalBounds
                    ElseIf TypeOf Drawables(Name2) Is Text Then
                        Obj2 = CType(Drawables(Name2), Text).GetGlobalBounds
                    Else
                        Throw New InvalidCastException("The Object 2 (" & Name2 & ") isn't castable!")
                    End If
                    ' The Boolean from Intersects is converted to a Small Basic Primitive.
                    Return Obj1.Intersects(Obj2)
                Else
                    Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name2 & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
                End If
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name1 & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetCollision")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Returns a Small Basic array of the names of the other Sprites, Shapes and Texts whose
    ''' bounding boxes overlap Name's box, using the same test as GetCollision. Objects of any other
    ''' kind are skipped silently rather than reported. Each hit is keyed by the number of hits
    ''' found so far, so the keys run 0, 1, 2 and so on in the order Drawables is enumerated. For
    ''' example, if Ball overlaps Wall and Floor, the result maps 0 and 1 to those two names. With
    ''' no overlaps the array has no entries.
    ''' </summary>
    Public Function GetCollisions(Name As Primitive) As Primitive
        Try
            If Drawables.ContainsKey(Name) Then
                Dim Objs As New Dictionary(Of Primitive, Primitive)
                Dim Obj As FloatRect
                If TypeOf Drawables(Name) Is Sprite Then
                    Obj = CType(Drawables(Name), Sprite).GetGlobalBounds
                ElseIf TypeOf Drawables(Name) Is Shape Then
                    Obj = CType(Drawables(Name), Shape).GetGlobalBounds
                ElseIf TypeOf Drawables(Name) Is Text Then
                    Obj = CType(Drawables(Name), Text).GetGlobalBounds
                Else
                    Throw New InvalidCastException("The Object '" & Name & "' isn't castable!")
                End If
                For Each Item As KeyValuePair(Of Primitive, Drawable) In Drawables
                    ' The object itself is excluded by comparing keys, since its own box would
                    ' otherwise count as a hit.
                    If Item.Key <> Name Then
                        If TypeOf Item.Value Is Sprite Then
                            Dim Obj2 As FloatRect = CType(Item.Value, Sprite).GetGlobalBounds
                            If Obj.Intersects(Obj2) Then
                                Objs.Add(Objs.Count, Item.Key)
                            End If
                        ElseIf TypeOf Item.Value Is Shape Then
                            Dim Obj2 As FloatRect = CType(Item.Value, Shape).GetGlobalBounds
                            If Obj.Intersects(Obj2) Then
                                Objs.Add(Objs.Count, Item.Key)
                            End If
                        ElseIf TypeOf Item.Value Is Text Then
                            Dim Obj2 As FloatRect = CType(Item.Value, Text).GetGlobalBounds
                            If Obj.Intersects(Obj2) Then
                                Objs.Add(Objs.Count, Item.Key)
                            End If
                        End If
                    End If
                Next
                ' Converts the index-to-name dictionary into the array value that Small Basic
                ' programs read.
                Return Primitive.ConvertFromMap(Objs)
            Else
                Throw New UserCausedException(UserExceptionCause.ObjectNotFound, "The Object '" & Name & "' doesn't exist!", "Has the Object been created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "GraphicObjects.GetCollisions")
            Return Logic.False
        End Try
    End Function

End Module
