' Stand-in for the rest of the Small Basic runtime that this project calls: the type attribute,
' the event callback, Math, Array, Program and the ImageList of loaded images.
Imports System.Collections.Generic
Imports System.Drawing

Namespace Microsoft.SmallBasic.Library
    ''' <summary>Marks a type that Small Basic programs can call.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class SmallBasicTypeAttribute
        Inherits Attribute
    End Class

    Public Delegate Sub SmallBasicCallback()

    Public NotInheritable Class Math
        Private Shared ReadOnly Random As New Random()

        Public Shared Function Max(a As Primitive, b As Primitive) As Primitive
            Return System.Math.Max(CDbl(a), CDbl(b))
        End Function

        Public Shared Function Min(a As Primitive, b As Primitive) As Primitive
            Return System.Math.Min(CDbl(a), CDbl(b))
        End Function

        ''' <summary>A whole number from 1 to maxNumber.</summary>
        Public Shared Function GetRandomNumber(maxNumber As Primitive) As Primitive
            Return Random.Next(1, System.Math.Max(1, CInt(maxNumber)) + 1)
        End Function
    End Class

    Public NotInheritable Class Array
        Public Shared Function ContainsIndex(array As Primitive, index As Primitive) As Primitive
            Return array.ContainsKey(index)
        End Function
    End Class

    Public NotInheritable Class Program
        Public Shared Sub [End]()
            Environment.Exit(0)
        End Sub
    End Class

    ''' <summary>The images a program loaded, each under the name LoadImage returns.</summary>
    Public NotInheritable Class ImageList
        Private Shared ReadOnly Images As New Dictionary(Of String, Image)

        Public Shared Function LoadImage(fileNameOrUrl As Primitive) As Primitive
            Dim location As String = fileNameOrUrl
            Dim loaded As Image
            If IO.File.Exists(location) Then
                loaded = New Bitmap(location)
            Else
                Using client As New Net.WebClient()
                    loaded = New Bitmap(New IO.MemoryStream(client.DownloadData(location)))
                End Using
            End If
            Dim name As String = "ImageList" & (Images.Count + 1)
            Images(name) = loaded
            Return name
        End Function

        Public Shared Function GetWidthOfImage(imageName As Primitive) As Primitive
            Return Images(imageName).Width
        End Function

        Public Shared Function GetHeightOfImage(imageName As Primitive) As Primitive
            Return Images(imageName).Height
        End Function
    End Class
End Namespace
