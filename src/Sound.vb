' Wraps SFML audio for Small Basic programs, holding two module-level tracks: a music track that
' is loaded once and then driven by the play, pause, stop, position and volume members, and a
' sound-effect track that is loaded and started in one call. The module constructor writes the
' native audio DLLs that match the process bitness into the working directory before any track is
' created, and ends the program if that fails. Loading a new file into either track stops and
' disposes the old one but carries its volume over. Each public member catches its own exceptions
' and passes them to Errors.ThrowError with its name, so no exception reaches the Small Basic
' caller; most of them then return Logic.False.
Imports Microsoft.SmallBasic.Library
Imports SFML.Audio

'''<summary>
'''The Sound Library is intended for all of your sound or music themed jobs.
'''</summary>
<SmallBasicType()> Public Module Sound
    ''' <summary>
    ''' Both fields are SFML Music objects, so sound effects are streamed from their file just like
    ''' music. Each stays Nothing until the first successful LoadMusic or PlaySoundEffect, and those
    ''' two methods are the only places that assign them.
    ''' </summary>
    Private Music, SoundEffect As Music

    ''' <summary>
    ''' Module constructor: runs once, before the first access to any member of Sound, so the native
    ''' DLLs are on disk before the first Music object is constructed.
    ''' </summary>
    Sub New()
        Try
            ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, and the extracted DLLs
            ' must match the bitness of the running process.
            If IntPtr.Size = 8 Then
                ' "." is the current working directory. WriteBinary deletes any existing copy
                ' before writing, which throws while another process still has that DLL loaded,
                ' the case the message below hints at.
                Tools.Extract64Audio(".")
            Else
                Tools.Extract32Audio(".")
            End If
        Catch ex As Exception
            ' Program.End stops the Small Basic program, so no member runs without the audio DLLs.
            MsgBox("The audio library cannot be extracted!" & vbCr &
   "Maybe there's already an instance of this Program running inside this Folder?" & vbCr &
   "This program will be terminated!", MsgBoxStyle.Critical) : Program.End()
        End Try
    End Sub

    '''<summary>
    '''Will load a music from the given Path.
    '''</summary>

    Public Function LoadMusic(Path As Primitive) As Primitive
        Try
            ' Path is a Primitive and converts implicitly to a String here and in the Music
            ' constructor.
            If System.IO.File.Exists(Path) Then
                If Not IsNothing(Music) Then
                    ' A playing or paused track is stopped before its native resources are
                    ' released.
                    If Music.Status <> SoundStatus.Stopped Then Music.Stop()
                    ' The volume is read before Dispose and applied to the new track, so a volume
                    ' the user set, say 40, stays 40 after loading another file. A first load
                    ' keeps SFML's default volume.
                    Dim Volume As Single = Music.Volume
                    Music.Dispose()
                    ' Cleared first, so a file that fails to open leaves no disposed track behind.
                    Music = Nothing
                    Music = New Music(Path)
                    Music.Volume = Volume
                Else
                    Music = New Music(Path)
                End If
                Return Logic.True
            Else
                ' This exception is caught by the Catch below like any other failure, so a missing
                ' file ends as an Errors.ThrowError report and a Logic.False result.
                Throw New UserCausedException(UserExceptionCause.ResourceNotFound, "The Sound at '" & Path & "' doesn't exist!", "Is it's name spelled right and is the Sound in a reachable place to the program?")
            End If
        Catch ex As Exception
            ' Every failure lands here, including a file SFML cannot decode. The caller only sees
            ' the False result.
            Errors.ThrowError(ex, "Sound.LoadMusic")
            Return Logic.False
        End Try
    End Function

    '''<summary>
    '''Will load and instantly play a Sound Effect.
    '''</summary>

    Public Function PlaySoundEffect(Path As Primitive) As Primitive
        Try
            If System.IO.File.Exists(Path) Then
                ' Works like LoadMusic's replace step: stop, keep the volume, dispose, clear, then
                ' open the new file.
                If Not IsNothing(SoundEffect) Then
                    If SoundEffect.Status <> SoundStatus.Stopped Then SoundEffect.Stop()
                    Dim Volume As Single = SoundEffect.Volume
                    SoundEffect.Dispose()
                    SoundEffect = Nothing
                    SoundEffect = New Music(Path)
                    SoundEffect.Volume = Volume
                Else
                    SoundEffect = New Music(Path)
                End If
                ' Only one effect plays at a time. A second call stops the first one above before
                ' starting the new one.
                SoundEffect.Play()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.ResourceNotFound, "The Sound at '" & Path & "' doesn't exist!", "Is it's name spelled right and is the Sound in a reachable place to the program?")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Sound.PlaySoundEffect")
            Return Logic.False
        End Try
    End Function

    '''<summary>
    '''Will play the loaded Music.
    '''</summary>

    Public Function PlayMusic() As Primitive
        Try
            If Not IsNothing(Music) Then
                ' SFML resumes a paused track from where it paused and restarts a stopped one from
                ' the beginning.
                Music.Play()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Sound.PlayMusic")
            Return Logic.False
        End Try
    End Function

    '''<summary>
    '''Will stop the Music you can start playing again using Sound.PlayMusic.
    '''</summary>

    Public Function StopMusic() As Primitive
        Try
            If Not IsNothing(Music) Then
                ' Stop rewinds to the start, unlike PauseMusic, which keeps the position.
                Music.Stop()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Sound.StopMusic")
            Return Logic.False
        End Try
    End Function

    '''<summary>
    '''Will pause music play the music loaded using Sound.PlayMusic.
    '''</summary>

    Public Function PauseMusic() As Primitive
        Try
            If Not IsNothing(Music) Then
                Music.Pause()
                Return Logic.True
            Else
                Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
            End If
        Catch ex As Exception
            Errors.ThrowError(ex, "Sound.PauseMusic")
            Return Logic.False
        End Try
    End Function

    '''<summary>
    '''The Music loaded to play with Sound.PlayMusic.
    '''</summary>

    Public ReadOnly Property IsMusicLoaded As Primitive
        Get
            Try
                ' The Boolean converts implicitly to a Small Basic Primitive, "True" or "False".
                Return Not IsNothing(Music)
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsMusicLoaded")
                Return Logic.False
            End Try
        End Get
    End Property

    '''<summary>
    '''The Sound Effect.
    '''</summary>

    Public ReadOnly Property IsSoundEffectLoaded As Primitive
        Get
            Try
                Return Not IsNothing(SoundEffect)
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsSoundEffectLoaded")
                Return Logic.False
            End Try
        End Get
    End Property

    '''<summary>
    '''Tells you if the loaded Music is Paused.
    '''</summary>

    Public ReadOnly Property IsMusicPaused As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    ' Compares against SFML's status, so a stopped track reports False here even
                    ' though it is not playing.
                    Return Music.Status = SoundStatus.Paused
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsMusicPaused")
            End Try
        End Get
    End Property

    '''<summary>
    '''Tells you if the loaded Music Stopped.
    '''</summary>

    Public ReadOnly Property IsMusicStopped As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    Return Music.Status = SoundStatus.Stopped
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsMusicStopped")
            End Try
        End Get
    End Property

    '''<summary>
    '''Tells you if the loaded Music is playing.
    '''</summary>

    Public ReadOnly Property IsMusicPlaying As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    Return Music.Status = SoundStatus.Playing
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsMusicPlaying")
            End Try
        End Get
    End Property

    '''<summary>
    '''Tells you if the Sound Effect is playing.
    '''</summary>

    Public ReadOnly Property IsSoundEffectPlaying As Primitive
        Get
            Try
                If Not IsNothing(SoundEffect) Then
                    ' A finished effect reports Stopped, so this turns False once the clip has
                    ' played to its end.
                    Return SoundEffect.Status = SoundStatus.Playing
                Else
                    ' The message points to PlaySoundEffect, the only place that creates the
                    ' effect track.
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "A Sound Effect hasn't been initalized yet!", "Initalize it using the Sound.PlaySoundEffectFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.IsSoundEffectPlaying")
            End Try
        End Get
    End Property

    '''<summary>
    '''The duration of the loaded Music.
    '''</summary>

    Public ReadOnly Property MusicDuration As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    ' TotalSeconds is a Double, so a 2½-minute file returns 150 and shorter clips
                    ' can return fractions such as 1.25.
                    Return Music.Duration.TotalSeconds
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.MusicDuration")
                Return Logic.False
            End Try
        End Get
    End Property

    '''<summary>
    '''The playing position of the loaded Music.
    '''</summary>

    Public Property MusicPosition As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    ' Returns the current offset in seconds, in the same unit the setter takes.
                    Return Music.PlayingOffset.TotalSeconds
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.MusicPosition")
                Return Logic.False
            End Try
        End Get
        Set(ByVal value As Primitive)
            Try
                If Not IsNothing(Music) Then
                    ' A playing track is paused while the offset is changed, then resumed. A
                    ' paused or stopped track keeps its state and only moves its offset.
                    Dim IsPlaying As Boolean = False
                    If Music.Status = SoundStatus.Playing Then
                        IsPlaying = True
                        Music.Pause()
                    End If
                    ' CDbl converts the Primitive, so "12.5" seeks to 12.5 seconds.
                    Music.PlayingOffset = TimeSpan.FromSeconds(CDbl(value))
                    If IsPlaying Then Music.Play()
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.MusicPosition")
            End Try
        End Set
    End Property

    '''<summary>
    '''The Volume of the loaded Music.
    '''</summary>

    Public Property MusicVolume As Primitive
        Get
            Try
                If Not IsNothing(Music) Then
                    Return Music.Volume
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.MusicVolume")
                Return Logic.False
            End Try
        End Get
        Set(ByVal value As Primitive)
            Try
                If Not IsNothing(Music) Then
                    ' SFML volume runs from 0 (silent) to 100 (full).
                    Music.Volume = value
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "The Music hasn't been initalized yet!", "Initalize the Music using the Sound.LoadMusicFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.MusicVolume")
            End Try
        End Set
    End Property

    '''<summary>
    '''The Volume of the Sound Effect.
    '''</summary>

    Public Property SoundEffectVolume As Primitive
        Get
            Try
                If Not IsNothing(SoundEffect) Then
                    Return SoundEffect.Volume
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "A Sound Effect hasn't been initalized yet!", "Initalize it using the Sound.PlaySoundEffectFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.SoundEffectVolume")
                Return Logic.False
            End Try
        End Get
        Set(value As Primitive)
            Try
                If Not IsNothing(SoundEffect) Then
                    ' Affects only the current effect, but PlaySoundEffect copies it onto the next
                    ' effect it loads.
                    SoundEffect.Volume = value
                Else
                    Throw New UserCausedException(UserExceptionCause.InitializationInvalid, "A Sound Effect hasn't been initalized yet!", "Initalize it using the Sound.PlaySoundEffectFrom* functions!")
                End If
            Catch ex As Exception
                Errors.ThrowError(ex, "Sound.SoundEffectVolume")
            End Try
        End Set
    End Property
End Module
