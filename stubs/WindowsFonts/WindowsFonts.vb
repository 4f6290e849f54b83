' Stand-in for the Windows host's fonts: registers each TrueType font fontconfig knows on this
' machine in Mono's registry, under HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts as
' "<Name> (TrueType)" = "<file>.ttf", and copies the file to the path FontResolver builds from
' %WINDIR%, "<WINDIR>\Fonts\<file>.ttf", backslashes as written, so that managed code, libgdiplus
' and CSFML all open it. WINDIR must be set to the same folder for the programs that use the fonts.
Imports Microsoft.Win32

Module WindowsFonts
    Function Main() As Integer
        Dim windir As String = Environment.GetEnvironmentVariable("WINDIR")
        If String.IsNullOrEmpty(windir) Then
            Console.Error.WriteLine("Set WINDIR to the folder that is to stand for Windows' own.")
            Return 1
        End If
        Dim list As New Diagnostics.ProcessStartInfo("fc-list", ":fontformat=TrueType --format ""%{file}|%{fullname[0]}\n""")
        list.UseShellExecute = False
        list.RedirectStandardOutput = True
        Dim fonts As String = Diagnostics.Process.Start(list).StandardOutput.ReadToEnd()

        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(windir))
        Dim count As Integer = 0
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts")
        For Each line As String In fonts.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts As String() = line.Split("|"c)
            Dim file As String = IO.Path.GetFileName(parts(0))
            IO.File.Copy(parts(0), windir & "\Fonts\" & file, True)
            key.SetValue(parts(1) & " (TrueType)", file)
            count += 1
        Next
        key.Close()
        Console.WriteLine("Registered " & count & " TrueType fonts under " & windir & "\Fonts")
        Return 0
    End Function
End Module
