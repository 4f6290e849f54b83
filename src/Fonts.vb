Imports Microsoft.SmallBasic.Library

''' <summary>
''' Lets you access, create and delete userinstalled Fonts
''' </summary>
''' <remarks></remarks>
<SmallBasicType()>
Public Module Fonts
    ''' <summary>
    ''' Adds a local Font that can be used in the program
    ''' </summary>
    ''' <param name="Name">The Name to be given to the Font (mostly the same as Filename)</param>
    ''' <param name="Path">The Full Path to the fontfile</param>
    ''' <returns>Logic.True if successful</returns>
    ''' <remarks></remarks>
    Public Function AddUserFont(ByVal Name As Primitive, ByVal Path As Primitive) As Primitive
        ' Both refusals below return Logic.False without calling Errors.ThrowError, unlike the
        ' other members, which raise a FontNotFound error.
        Try
            ' A name already in use is refused even when Path points to a different file.
            If FontResolver.FontExists(Name) = False Then
                ' File.Exists gives False for an empty or malformed path, or one the process can't
                ' read, instead of throwing.
                If IO.File.Exists(Path) Then
                    FontResolver.AddFont(Name, Path)
                    Return Logic.True
                Else
                    Return Logic.False
                End If
            Else
                Return Logic.False
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.AddUserFont")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Removes a local Font that can be used in the program
    ''' </summary>
    ''' <param name="Name">The Name of the Font to be removed</param>
    ''' <returns>Logic.True if successful</returns>
    ''' <remarks></remarks>
    Public Function RemoveUserFont(ByVal Name As Primitive) As Primitive
        Try
            If FontResolver.FontExists(Name) = True Then
                FontResolver.RemoveFont(Name)
                Return Logic.True
            Else
                ' Thrown inside the Try so its own Catch passes it to Errors.ThrowError with this
                ' member's name.
                Throw New UserCausedException(UserExceptionCause.FontNotFound, "The Font '" & CStr(Name) & "' isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.RemoveUserFont")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Gives back the Path of a Specific System Font
    ''' </summary>
    ''' <param name="Name">The Name of the Font (eg. Arial)</param>
    ''' <returns>The Path of the Font (string)</returns>
    ''' <remarks></remarks>
    Public Function GetSystemFontPath(ByVal Name As Primitive) As Primitive
        Try
            If FontResolver.SystemFontExists(Name) = True Then
                Return FontResolver.GetSystemFontPath(Name)
            Else
                Throw New UserCausedException(UserExceptionCause.FontNotFound, "The Font '" & CStr(Name) & "' isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.GetSystemFontPath")
            ' On failure the result is the False value rather than a path.
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Gives back the Path of a Specific User Font
    ''' </summary>
    ''' <param name="Name">The Name of the Font (eg. Arial)</param>
    ''' <returns>The Path of the Font</returns>
    ''' <remarks></remarks>
    Public Function GetUserFontPath(ByVal Name As Primitive) As Primitive
        Try
            ' Checks with FontExists, the same test AddUserFont uses, not SystemFontExists.
            If FontResolver.FontExists(Name) = True Then
                Return FontResolver.GetFontPath(Name)
            Else
                Throw New UserCausedException(UserExceptionCause.FontNotFound, "The Font '" & CStr(Name) & "' isn't known!", "Is the Font installed and right spelled? Check eg. Word for the Font's name.")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.GetUserFontPath")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Checks if a SystemFont exists
    ''' </summary>
    ''' <param name="Name">Name of the Font (eg. Arial)</param>
    ''' <returns>Logic.True if the Font exists</returns>
    ''' <remarks></remarks>
    Public Function SystemFontExists(ByVal Name As Primitive) As Primitive
        Try
            Return FontResolver.SystemFontExists(Name)
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.SystemFontExists")
            Return Logic.False
        End Try
    End Function

    ''' <summary>
    ''' Checks if a UserFont exists
    ''' </summary>
    ''' <param name="Name">Name of the Font (eg. Arial)</param>
    ''' <returns>Logic.True if the Font exists</returns>
    ''' <remarks></remarks>
    Public Function UserFontExists(ByVal Name As Primitive) As Primitive
        Try
            ' The result of FontExists is returned as is; Logic.False is used only when the call
            ' throws.
            Return FontResolver.FontExists(Name)
        Catch ex As Exception
            Errors.ThrowError(ex, "Fonts.UserFontExists")
            Return Logic.False
        End Try
    End Function
End Module
