' Reads and writes a whole text file as a single Small Basic value, turning failures into
' ThrowError calls and False results.
Imports Microsoft.SmallBasic.Library
Imports System.IO

<SmallBasicType()> Public Module Database
    Public Function Read(ByVal Path As Primitive) As Primitive
        Try
            Dim _path As String = CType(Path, String)
            ' A missing file raises ResourceNotFound as a user error, so the caller gets False and
            ' LastErrorReason explains why.
            If File.Exists(_path) Then Return New Primitive(File.ReadAllText(_path)) Else Throw New UserCausedException(UserExceptionCause.ResourceNotFound, "The Database doesn't exist!", "Has the Database been created and is it's name spelled right?")
        Catch ex As Exception
            ThrowError(ex, "Database.Read")
            Return Logic.False
        End Try
    End Function

    Public Function Write(ByVal Data As Primitive, ByVal Path As Primitive) As Primitive
        Try
            WriteContents(CType(Path, String), Data)
            Return Logic.True
        Catch ex As Exception
            ThrowError(ex, "Database.Write")
            Return Logic.False
        End Try
    End Function

    Private Sub WriteContents(ByVal path As String, ByVal p As Primitive)
        ' Any existing file is overwritten with the value's text form.
        File.WriteAllText(path, p.ToString)
    End Sub
End Module
