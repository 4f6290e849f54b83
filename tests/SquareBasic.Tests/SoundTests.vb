''' <summary>What Sound reported before anything was loaded, read before the sound tests run.</summary>
Public Class BeforeLoad
    ''' <summary>
    ''' One reason per probed member, in the order of the array in New, so the test compares four
    ''' entries by position.
    ''' </summary>
    Public ReadOnly Results As New List(Of String)

    ''' <summary>
    ''' xUnit builds this fixture once, before any SoundTests test, so nothing has been loaded by
    ''' them yet.
    ''' </summary>
    Public Sub New()
        For Each member As Func(Of Primitive) In {Function() Sound.IsMusicPlaying, Function() Sound.MusicPosition,
                                                  Function() Sound.PlayMusic(), Function() Sound.SoundEffectVolume}
            ' Reading the reason empties it, so the reason added next comes only from the member
            ' invoked.
            Dim drain As Primitive = Errors.LastErrorReason
            member.Invoke()
            Results.Add(CStr(Errors.LastErrorReason))
        Next
    End Sub
End Class

''' <summary>Jobs 21 and 22: music and sound effects, played into OpenAL Soft's wave-file output.</summary>
Public Class SoundTests
    Implements IClassFixture(Of BeforeLoad)
    Private ReadOnly Before As BeforeLoad
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own random temp folder.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName

    Public Sub New(before As BeforeLoad)
        Me.Before = before
    End Sub

    ''' <summary>Writes a sine tone as a 16-bit mono WAV file at 44100 Hz.</summary>
    Private Function Tone(name As String, seconds As Double, frequency As Double) As String
        Dim path As String = IO.Path.Combine(Folder, name & ".wav")
        ' At 44100 samples per second, 2 seconds gives 88200 samples, 176400 data bytes.
        Dim samples As Integer = CInt(44100 * seconds)
        Using writer As New IO.BinaryWriter(IO.File.Create(path))
            ' The RIFF size counts what follows it: 4 bytes of WAVE, 24 of fmt chunk and 8 of data
            ' header make 36, plus the samples.
            writer.Write("RIFF".ToCharArray()) : writer.Write(36 + samples * 2) : writer.Write("WAVEfmt ".ToCharArray())
            ' PCM format 1, one channel, 44100 samples and 88200 bytes per second.
            writer.Write(16) : writer.Write(CShort(1)) : writer.Write(CShort(1)) : writer.Write(44100) : writer.Write(44100 * 2)
            writer.Write(CShort(2)) : writer.Write(CShort(16)) : writer.Write("data".ToCharArray()) : writer.Write(samples * 2)
            For i As Integer = 0 To samples - 1
                ' Amplitude 12000 stays inside Int16 and far above the 1000 that
                ' PlayedSoundLandsInTheOutputFile looks for.
                writer.Write(CShort(12000 * System.Math.Sin(2 * System.Math.PI * frequency * i / 44100)))
            Next
        End Using
        Return path
    End Function

    <Fact>
    Public Sub MembersBeforeLoadingReportInitializationInvalid()
        Assert.Equal({"InitializationInvalid", "InitializationInvalid", "InitializationInvalid", "InitializationInvalid"}, Before.Results.ToArray())
    End Sub

    <Fact>
    Public Sub MissingFilesAreResourceNotFound()
        AssertFails("ResourceNotFound", Function() Sound.LoadMusic(IO.Path.Combine(Folder, "none.wav")))
        AssertFails("ResourceNotFound", Function() Sound.PlaySoundEffect(IO.Path.Combine(Folder, "none.wav")))
    End Sub

    <Fact>
    Public Sub MusicLoadsPlaysPausesSeeksAndStops()
        Assert.True(CBool(Sound.LoadMusic(Tone("music", 2, 440))))
        Assert.True(CBool(Sound.IsMusicLoaded))
        Assert.True(CBool(Sound.IsMusicStopped))
        Assert.InRange(CDbl(Sound.MusicDuration), 1.99, 2.01)
        Sound.PlayMusic()
        Assert.True(CBool(Sound.IsMusicPlaying))
        Threading.Thread.Sleep(400)
        ' After 400 ms of play the position has moved but not reached the end; the wide range
        ' allows for start-up delay.
        Assert.InRange(CDbl(Sound.MusicPosition), 0.1, 1.0)
        Sound.PauseMusic()
        Assert.True(CBool(Sound.IsMusicPaused))
        ' Seeking while paused keeps the music paused.
        Sound.MusicPosition = 1.5
        Assert.InRange(CDbl(Sound.MusicPosition), 1.45, 1.55)
        Assert.True(CBool(Sound.IsMusicPaused))
        Sound.StopMusic()
        Assert.True(CBool(Sound.IsMusicStopped))
        Assert.Equal(0.0, CDbl(Sound.MusicPosition))

        Sound.MusicVolume = 40
        Assert.InRange(CDbl(Sound.MusicVolume), 39.99, 40.01)
        ' The volume set before this load must survive it.
        Sound.LoadMusic(Tone("second", 1, 880))
        Assert.InRange(CDbl(Sound.MusicVolume), 39.99, 40.01)
        Assert.InRange(CDbl(Sound.MusicDuration), 0.99, 1.01)
    End Sub

    <Fact>
    Public Sub AFileThatFailsToOpenLeavesNothingLoaded()
        Dim noise As String = IO.Path.Combine(Folder, "noise.wav")
        IO.File.WriteAllText(noise, "no sound in here")
        Sound.LoadMusic(Tone("kept", 1, 440))
        ' Text is not a sound: the failed load drops the music loaded before, so PlayMusic reports
        ' InitializationInvalid.
        Assert.False(CBool(Sound.LoadMusic(noise)))
        AssertFails("InitializationInvalid", Function() Sound.PlayMusic())
        Sound.PlaySoundEffect(Tone("cut", 1, 440))
        ' Likewise, the failed effect open drops the effect loaded just before.
        Assert.False(CBool(Sound.PlaySoundEffect(noise)))
        AssertFails("InitializationInvalid", Function() Sound.SoundEffectVolume)
    End Sub

    <Fact>
    Public Sub SoundEffectsPlayAtOnceAndReplaceEachOther()
        Assert.True(CBool(Sound.PlaySoundEffect(Tone("effect", 1, 660))))
        Assert.True(CBool(Sound.IsSoundEffectLoaded))
        Assert.True(CBool(Sound.IsSoundEffectPlaying))
        Sound.SoundEffectVolume = 30
        ' A second effect replaces the first and keeps its volume.
        Assert.True(CBool(Sound.PlaySoundEffect(Tone("next", 1, 330))))
        Assert.True(CBool(Sound.IsSoundEffectPlaying))
        Assert.InRange(CDbl(Sound.SoundEffectVolume), 29.99, 30.01)
    End Sub

    <Fact>
    Public Sub PlayedSoundLandsInTheOutputFile()
        Dim output As String = "/tmp/squarebasic-sound.wav"
        Sound.PlaySoundEffect(Tone("loud", 0.5, 440))
        ' Waits past the end of the half-second tone so its samples reach the output file.
        Threading.Thread.Sleep(800)
        Dim loudest As Integer = 0
        ' ReadWrite sharing lets the file open while the audio output may still hold it.
        Using stream As New IO.FileStream(output, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim data(CInt(stream.Length) - 1) As Byte
            stream.Read(data, 0, data.Length)
            ' Skips a 44-byte WAV header and reads each byte pair as a 16-bit sample.
            For i As Integer = 44 To data.Length - 2 Step 2
                loudest = System.Math.Max(loudest, System.Math.Abs(CInt(BitConverter.ToInt16(data, i))))
            Next
        End Using
        Assert.True(loudest > 1000, "loudest sample " & loudest)
    End Sub
End Class
