' Shared helpers used across the library: writing the native SFML DLLs, held as byte arrays in
' My.Resources, next to the program in 32- or 64-bit form for graphics or audio, pumping window
' events, percent-encoding strings for URLs and XML-serializing objects to a string. All
' extraction goes through WriteBinary, which replaces any existing file of the same name.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports SFML.Graphics
Imports SquareBasic.My.Resources

Public Class Tools
    Public Const SquareVersion As String = "0.6.1"
    ''' <summary>
    ''' Path is a folder. The DLL file names are fixed because the SFML .NET bindings load them by
    ''' those names.
    ''' </summary>
    Public Shared Sub Extract32Video(Path As String)
        WriteBinary(csfml_graphics_32, Path & "\csfml-graphics-2.dll")
        WriteBinary(csfml_window_32, Path & "\csfml-window-2.dll")
    End Sub

    Public Shared Sub Extract64Video(Path As String)
        WriteBinary(csfml_graphics_64, Path & "\csfml-graphics-2.dll")
        WriteBinary(csfml_window_64, Path & "\csfml-window-2.dll")
    End Sub
    Public Shared Sub Extract32Audio(Path As String)
        WriteBinary(csfml_audio_32, Path & "\csfml-audio-2.dll")
        WriteBinary(libsndfile_32, Path & "\libsndfile-1.dll")
        WriteBinary(openal32_32, Path & "\openal32.dll")
    End Sub

    Public Shared Sub Extract64Audio(Path As String)
        WriteBinary(csfml_audio_64, Path & "\csfml-audio-2.dll")
        WriteBinary(libsndfile_64, Path & "\libsndfile-1.dll")
        WriteBinary(openal32_64, Path & "\openal32.dll")
    End Sub

    ''' <summary>
    ''' Call once per frame: DoEvents handles pending WinForms messages, then DispatchEvents handles
    ''' the SFML window's own queue, so both stay responsive.
    ''' </summary>
    Public Shared Sub DoStuff(ByRef Window As RenderWindow)
        Application.DoEvents() : Window.DispatchEvents()
    End Sub

    ''' <summary>
    ''' Digits and ASCII letters pass through, a space becomes "%20" or "+", and every other
    ''' character becomes "%" plus its hex code, two digits at least: "a b!" gives "a%20b%21".
    ''' </summary>
    Public Shared Function URLEncode(ByVal StringToEncode As String, Optional ByVal UsePlusRatherThanHexForSpace As Boolean = False) As String
        Dim TempAns As String = ""
        Dim CurChr As Integer
        CurChr = 1
        ' Mid is 1-based, and the loop ends after the last character. An empty string skips the
        ' loop and returns "".
        Do Until CurChr - 1 = Len(StringToEncode)
            Select Case Asc(Mid(StringToEncode, CurChr, 1))
                Case 48 To 57, 65 To 90, 97 To 122
                    TempAns = TempAns & Mid(StringToEncode, CurChr, 1)
                Case 32
                    If UsePlusRatherThanHexForSpace = True Then
                        TempAns = TempAns & "+"
                    Else
                        ' Hex(32) is "20", so a space becomes "%20".
                        TempAns = TempAns & "%" & Hex(32)
                    End If
                Case Else
                    ' Asc gives the code in the system ANSI code page. PadLeft keeps two digits
                    ' for codes under 16, so a tab (9) becomes "%09".
                    TempAns = TempAns & "%" & Hex$(Asc(Mid(StringToEncode, CurChr, 1))).PadLeft(2, "0"c)
            End Select

            CurChr = CurChr + 1
        Loop
        URLEncode = TempAns
    End Function
    Public Shared Sub RemoveIfExists(Path As String)
        If IO.File.Exists(Path) Then IO.File.Delete(Path)
    End Sub
    Public Shared Sub WriteBinary(ByVal Bytes As Byte(), ByVal Path As String)
        ' An existing file is deleted first, so the result holds exactly the given bytes.
        RemoveIfExists(Path)
        System.IO.File.WriteAllBytes(Path, Bytes)
    End Sub
    Public Shared Function Serialize(ByVal obj As Object) As String
        Dim objMemoryStream As New MemoryStream
        Dim sw As New StreamWriter(objMemoryStream)
        ' Serializes by the object's runtime type. XmlSerializer needs that type to be public with
        ' a parameterless constructor.
        Dim x As New System.Xml.Serialization.XmlSerializer(obj.GetType)
        x.Serialize(sw, obj)
        ' Rewinds the shared memory stream so the reader starts at the first byte the writer
        ' produced.
        objMemoryStream.Position = 0
        Dim sr As New StreamReader(objMemoryStream)
        Dim str As String = sr.ReadToEnd
        ' Closing the reader also closes the memory stream underneath it.
        sr.Close()
        Return str
    End Function
End Class
