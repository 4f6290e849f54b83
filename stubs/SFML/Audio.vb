' Stand-in for SFML.Net's SFML.Audio namespace: Music, a real CSFML 2.5 streamed track.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SFML.Audio
    Public Enum SoundStatus
        Stopped
        Paused
        Playing
    End Enum

    Public Class Music
        Implements IDisposable
        Private Const Audio As String = "libcsfml-audio.so.2.5"
        Private Handle As IntPtr

        <DllImport(Audio)>
        Private Shared Function sfMusic_createFromFile(path As String) As IntPtr
        End Function
        <DllImport(Audio)>
        Private Shared Sub sfMusic_destroy(music As IntPtr)
        End Sub
        <DllImport(Audio)>
        Private Shared Sub sfMusic_play(music As IntPtr)
        End Sub
        <DllImport(Audio)>
        Private Shared Sub sfMusic_pause(music As IntPtr)
        End Sub
        <DllImport(Audio)>
        Private Shared Sub sfMusic_stop(music As IntPtr)
        End Sub
        <DllImport(Audio)>
        Private Shared Function sfMusic_getStatus(music As IntPtr) As SoundStatus
        End Function
        <DllImport(Audio)>
        Private Shared Sub sfMusic_setVolume(music As IntPtr, volume As Single)
        End Sub
        <DllImport(Audio)>
        Private Shared Function sfMusic_getVolume(music As IntPtr) As Single
        End Function
        ' sfTime is a struct holding one 64-bit count of microseconds, passed as that count.
        <DllImport(Audio)>
        Private Shared Function sfMusic_getDuration(music As IntPtr) As Long
        End Function
        <DllImport(Audio)>
        Private Shared Function sfMusic_getPlayingOffset(music As IntPtr) As Long
        End Function
        <DllImport(Audio)>
        Private Shared Sub sfMusic_setPlayingOffset(music As IntPtr, offset As Long)
        End Sub

        Public Sub New(path As String)
            Handle = sfMusic_createFromFile(path)
            ' When CSFML cannot open the file, this stub throws IOException, whereas SFML.Net
            ' throws its own LoadingFailedException.
            If Handle = IntPtr.Zero Then Throw New IOException("Failed to open music from file " & path)
        End Sub

        Public ReadOnly Property Status As SoundStatus
            Get
                Return sfMusic_getStatus(Handle)
            End Get
        End Property

        Public Property Volume As Single
            Get
                Return sfMusic_getVolume(Handle)
            End Get
            Set(value As Single)
                sfMusic_setVolume(Handle, value)
            End Set
        End Property

        ''' <summary>
        ''' Duration and PlayingOffset are TimeSpan values here, converted from CSFML's microseconds
        ''' at 10 ticks each (2 s is 2,000,000 µs, or 20,000,000 ticks); SFML.Net gives its own Time
        ''' type instead.
        ''' </summary>
        Public ReadOnly Property Duration As TimeSpan
            Get
                Return TimeSpan.FromTicks(sfMusic_getDuration(Handle) * 10)
            End Get
        End Property

        Public Property PlayingOffset As TimeSpan
            Get
                Return TimeSpan.FromTicks(sfMusic_getPlayingOffset(Handle) * 10)
            End Get
            Set(value As TimeSpan)
                sfMusic_setPlayingOffset(Handle, value.Ticks \ 10)
            End Set
        End Property

        Public Sub Play()
            sfMusic_play(Handle)
        End Sub

        Public Sub Pause()
            sfMusic_pause(Handle)
        End Sub

        Public Sub [Stop]()
            sfMusic_stop(Handle)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Handle <> IntPtr.Zero Then sfMusic_destroy(Handle)
            Handle = IntPtr.Zero
        End Sub
    End Class
End Namespace
