Imports sb = Microsoft.SmallBasic.Library
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' This module is supposed to manipulate and save images (.bmp, .png, .jpg) <br/>
''' </summary>
<sb.SmallBasicType()>
Public Module ImageList

    ''' <summary>
    ''' Makes an Image from a file available with a specific name. <br/>
    ''' If the name is used, the previous Image  is released and overwritten.
    ''' </summary>
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="name">The name of the image.</param>
    ''' <param name="Path">The path of the image.</param>
    ''' <example>ImageList.LoadFromFile("Level1", "C:\Graphics\Config\Castle.png")</example>
    ''' <example>ImageList.LoadFromFile("Level1", ConfigFolder + "\Castle.bmp")</example>
    Public Function LoadFromFile(Name As sb.Primitive, Path As sb.Primitive) As sb.Primitive
        Try
            'Notes: '^b^ Searching for Image '^b^
            If Images.ContainsKey(Name) Then
                ' The old image is dropped before the file is checked, so a missing or unreadable
                ' file leaves the name empty rather than keeping the previous picture.
                Call RemoveImage(Name)
            End If
            If IO.File.Exists(Path.ToString) Then
                'Notes: '*** File is available.'
                Dim ImageInstance As Image
                'Notes: '^b^ Loading Image file '^b^
                Try
                    ' Image.FromFile keeps the file open for as long as the image is held, so that
                    ' file cannot be deleted or replaced meanwhile.
                    ImageInstance = Image.FromFile(Path.ToString)
                Catch ex As Exception
                    'Notes: '^^ Error corrupt or not supported image file '^^ 
                    Throw New UserCausedException(UserExceptionCause.ResourceInvalid, "The Image is corrupt or not in a supported format!", "Supported file formats are: PNG, JPG and BMP!")
                End Try
                ' Reached only after a successful decode, so a failed load stores nothing under
                ' the name.
                Images.Add(Name, ImageInstance)
                Return Logic.True 'Success! Image is available.
            Else
                'Notes: '*** No image file by that name.
                Throw New UserCausedException(UserExceptionCause.ResourceNotFound, "The Image at '" + CStr(Path) + "' doesn't exist!", "Is it's name spelled right and is the Image in a reachable place to the program?")
            End If
        Catch ex As Exception
            ' Every failure, including the user errors thrown above, is reported here with the
            ' method name. False is returned only if ThrowError returns.
            Errors.ThrowError(ex, "ImageList.LoadFromFile")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Makes an Image from a webadress (url) availaible with a specific name.<br/>
    ''' If the name is used, the previous Image  is released and overwritten. <br/>
    ''' Due to the webclient the image is currently only existing in those applications' RAM, but not as a file!
    ''' </summary>
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="name">The name of the image.</param>
    ''' <param name="Url">The url of the image.</param>
    Public Function LoadFromUrl(Name As sb.Primitive, Url As sb.Primitive) As sb.Primitive
        'Notes: '^bm^ Searching for Image '^bm^
        If Images.ContainsKey(Name) Then
            ' Removal happens before the download, so a failed download also leaves the name
            ' unset.
            Call RemoveImage(Name)
        End If
        Try
            Dim DataBuffer() As Byte
            Dim WebClient As Net.WebClient = New Net.WebClient
            DataBuffer = WebClient.DownloadData(Url.ToString)

            ' The stream is not closed, because an image from FromStream needs its stream open for
            ' as long as the image is used.
            Dim Stream As MemoryStream = New MemoryStream(DataBuffer)

            Dim ImageInstance As Image
            Try
                ImageInstance = Drawing.Bitmap.FromStream(Stream)
            Catch ex As Exception
                'Notes: '^^ Image can't be converted '^^ 
                Throw New UserCausedException(UserExceptionCause.ResourceInvalid, "The Image is corrupt or not in a supported format!", "Supported file formats are: PNG, JPG and BMP!")
            End Try
            Images.Add(Name, ImageInstance)
            Return Logic.True 'Success! Image is available.
        Catch ex As Exception
            Errors.ThrowError(ex, "ImageList.LoadFromUrl")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Creates a new Image with a specific Name and the corresponding canvas dimensions. <br/>
    ''' If the name is used, the previous Image  is released and overwritten. <br/>
    ''' If the image is available, this is true.
    ''' </summary>
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="name">The name of the image.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="Height">The height of the image.</param>
    Public Function CreateNew(Name As sb.Primitive, Width As sb.Primitive, Height As sb.Primitive) As sb.Primitive
        Try
            'Notes: '^bm^ Searching for Image '^bm^
            If Images.ContainsKey(Name) Then
                Call RemoveImage(Name)
            End If
            ' CInt rounds the Primitive values, and a zero or negative size makes the Bitmap
            ' constructor throw, which ends in False. CreateNew("Bg", 640, 480) stores a 640 by
            ' 480 bitmap of fully transparent pixels.
            Images.Add(Name, New Bitmap(CInt(Width), CInt(Height)))
            Return Logic.True 'Success! Image is available.
        Catch ex As Exception
            Errors.ThrowError(ex, "ImageList.CreateNew")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' It will be necessary to duplicate an image - for whatever reason. <br/>
    ''' E.g. Video Game Spritelist to ensure the original can't get damaged. But also for Modding Software and so on... <br/>
    ''' If everything went well and the image with the corresponding Name is available to use, True will be returned.
    ''' </summary>
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="Name">The name the duplicate of the image will have.</param>
    ''' <param name="SourceName">The name of the source image.</param>
    ''' <example>ImageList.DuplicateImage("LevelGold", "Level")</example>
    Public Function DuplicateImage(Name As sb.Primitive, SourceName As sb.Primitive) As sb.Primitive
        Try
            ' Without this check, the removal below would delete the source before it is copied.
            If SourceName <> Name Then
                If Images.ContainsKey(Name) Then
                    'Notes: '^m^ Searching for Image '^m^
                    Call RemoveImage(Name)
                End If
                If Images.ContainsKey(SourceName) Then
                    Dim NewImage As Bitmap
                    Dim Original As Image = Images.Item(SourceName)
                    ' The copy is a separate bitmap, so drawing on it leaves the source unchanged.
                    ' It is always 32 bits per pixel with alpha, whatever the source format.
                    NewImage = New Bitmap(Original.Width, Original.Height)
                    Dim graphic As Drawing.Graphics = Drawing.Graphics.FromImage(NewImage)
                    ' Drawn at its size in pixels, so a source of another resolution is not scaled.
                    graphic.DrawImage(Original, 0, 0, Original.Width, Original.Height)
                    ' Disposing the Graphics only releases the drawing surface, and the drawn
                    ' pixels stay in NewImage.
                    graphic.Dispose()
                    'Notes: '^b^ Saving Image '^b^
                    Images.Add(Name, NewImage)
                    Return Logic.True 'Success! Image is available.
                Else
                    Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" + CStr(SourceName) + "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
                End If
            Else
                'if SourceName = Name
                Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The duplicated image might not be called the same as its source!", "Choose another name for the new image!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "ImageList.DuplicateImage")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Disposes the image. <br/>
    ''' When an image is no longer needed, it can be released. <br/>
    ''' If everything went well and the image with the corresponding Name is no longer available to use, True will be returned.
    ''' </summary> 
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="Name">The name of the image to be removed.</param>
    Public Function RemoveImage(Name As sb.Primitive) As sb.Primitive
        Try
            If Images.ContainsKey(Name) Then
                ' The load, create and duplicate methods call this only after ContainsKey, so from
                ' there the not-found branch is never taken. Disposing releases the bitmap and
                ' the file a loaded image keeps open.
                Images.Item(Name).Dispose()
                Images.Remove(Name)
                Return Logic.True 'Success! Image is not longer available.
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" + CStr(Name) + "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "ImageList.DisposeImage")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Saves the image to the given path.<br/>
    ''' </summary>
    ''' <returns>True if successful, False if an error occurred.</returns>
    ''' <param name="Name">The name of the image to be saved.</param>
    ''' <param name="Path">The target-path of the image.</param>
    ''' <example>ImageList.SaveImage("THE AWESOME IMAGE", "C:\Graphics\MyNewImage.png")</example>
    Public Function SaveImage(Name As sb.Primitive, Path As sb.Primitive) As sb.Primitive
        Try
            If Images.ContainsKey(Name) Then
                If IO.File.Exists(Path) = True Then
                    ' An existing target file is deleted first, so it is gone even if the save
                    ' below fails.
                    IO.File.Delete(Path)
                End If
                ' GetDirectoryName gives "" for a bare name such as "pic.png", which means the
                ' current folder and needs no creating.
                If IO.Path.GetDirectoryName(Path) <> "" AndAlso IO.Directory.Exists(IO.Path.GetDirectoryName(Path)) = False Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
                End If
                ' The format comes from the extension; any other extension keeps the image's own
                ' format, which is PNG for bitmaps made by CreateNew or DuplicateImage.
                Select Case IO.Path.GetExtension(CStr(Path)).ToLowerInvariant()
                    Case ".bmp" : Images.Item(Name).Save(Path, ImageFormat.Bmp)
                    Case ".jpg", ".jpeg" : Images.Item(Name).Save(Path, ImageFormat.Jpeg)
                    Case ".png" : Images.Item(Name).Save(Path, ImageFormat.Png)
                    Case Else : Images.Item(Name).Save(Path)
                End Select
                Return Logic.True 'Success! Image is saved!
            Else
                Throw New UserCausedException(UserExceptionCause.ImageNotFound, "The Image '" + CStr(Name) + "' doesn't exist!", "Has the Image been loaded / created and is it's name spelled right?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "ImageList.SaveImage")
            Return Logic.False
        End Try
    End Function

End Module
