Imports sb = Microsoft.SmallBasic.Library
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' This Module gives access to the images of the Small Basic ImageList. <br/>
''' It shows the standard SquareBasic Style.
''' </summary>
<sb.SmallBasicType()>
Public Module GraphicsWindowImages

    ''' <summary>
    ''' Gets the width of a loaded image.
    ''' </summary>
    ''' <param name="imageName">The name of the image.</param>
    ''' <returns>The width of the image.</returns>
    Public Function GetWidthOfImage(imageName As sb.Primitive) As sb.Primitive
        ' Goes through the sb alias, so this reads the Small Basic library's ImageList, not the
        ' SquareBasic ImageList module of the same name.
        Return sb.ImageList.GetWidthOfImage(imageName)
    End Function

    ''' <summary>
    ''' Gets the height of a loaded image.
    ''' </summary>
    ''' <param name="imageName">The name of the image.</param>
    ''' <returns>The height of the image.</returns>
    Public Function GetHeightOfImage(imageName As sb.Primitive) As sb.Primitive
        Return sb.ImageList.GetHeightOfImage(imageName)
    End Function

    ''' <summary>
    ''' Loads an image from a file or an url.
    ''' </summary>
    ''' <param name="fileNameOrUrl">The file name or url of the image.</param>
    ''' <returns>The name of the loaded image.</returns>
    Public Function LoadImage(fileNameOrUrl As sb.Primitive) As sb.Primitive
        ' Script code must keep the returned name, because the two getters above look images up
        ' only by it.
        Return sb.ImageList.LoadImage(fileNameOrUrl)
    End Function

End Module
