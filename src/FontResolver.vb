Public Module FontResolver
    ''' <summary>
    ''' Runs once on first use. The Fonts initializer below runs before this body, so the
    ''' dictionary already exists. "Arial (TrueType)" is stored as "Arial", mapped to the file
    ''' under %WINDIR%\Fonts, or to the full path an entry may hold instead of a file name.
    ''' </summary>
    Sub New()
        Dim Reg As Microsoft.Win32.RegistryKey
        Reg = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts")

        Dim s As String
        For Each s In Reg.GetValueNames
            Dim NiceName As String = s.Replace(" (TrueType)", "")
            Dim FontFile As String = CType(Reg.GetValue(s), String)
            Fonts.Add(NiceName, If(IO.Path.IsPathRooted(FontFile), FontFile, My.Application.GetEnvironmentVariable("WINDIR") & "\Fonts\" & FontFile))
        Next
        Reg.Close()
    End Sub
    Private Fonts As New Dictionary(Of String, String)
    Private UserFonts As New Dictionary(Of String, String)
    Public Sub AddFont(FontName As String, FontPath As String)
        ' Names of system fonts are rejected. An existing user font with the same name is
        ' overwritten, not rejected. Lookups are case-sensitive.
        If Fonts.ContainsKey(FontName) Then Throw New Exception("The Font alredy exists!")
        UserFonts(FontName) = FontPath
    End Sub
    Public Sub RemoveFont(FontName As String)
        ' Unknown names are ignored, not treated as errors.
        If UserFonts.ContainsKey(FontName) Then UserFonts.Remove(FontName)
    End Sub
    Public Function FontExists(FontName As String) As Boolean
        ' Checks user-added fonts only; SystemFontExists covers the registry list.
        Return UserFonts.ContainsKey(FontName)
    End Function
    Public Function SystemFontExists(FontName As String) As Boolean
        Return Fonts.ContainsKey(FontName)
    End Function
    Public Sub ClearAll()
        ' Only user fonts are cleared; the system list stays for the program's lifetime.
        UserFonts.Clear()
    End Sub

    Public Function GetSystemFontPath(FontName As String) As String
        If Fonts.ContainsKey(FontName) Then
            Return Fonts(FontName)
        Else
            ' Nothing means not found; callers must check before using the path.
            Return Nothing
        End If
    End Function
    Public Function GetFontPath(FontName As String) As String
        If UserFonts.ContainsKey(FontName) Then
            Return UserFonts(FontName)
        Else
            Return Nothing
        End If
    End Function
End Module
