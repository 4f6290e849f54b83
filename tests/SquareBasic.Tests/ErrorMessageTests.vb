Imports System.Windows.Forms

''' <summary>Job 7: message boxes for errors, and the error report on the clipboard.</summary>
Public Class ErrorMessageTests
    ''' <summary>Runs the action while a user answers the first message box titled so with Enter.</summary>
    Private Shared Function Answering(title As String, action As Action) As Boolean
        Dim answered As Boolean = False
        ' This thread plays the user. It looks for a window with exactly this title up to 50
        ' times, 100 ms apart (about five seconds), then focuses it and presses Return. A true
        ' result only means such a window appeared and got the key.
        Dim user As New Threading.Thread(
            Sub()
                For i As Integer = 1 To 50
                    Dim id As String = WindowId(title)
                    If id <> "" Then
                        Run("xdotool", "windowfocus --sync " & id & " key Return")
                        answered = True
                        Return
                    End If
                    Threading.Thread.Sleep(100)
                Next
            End Sub)
        user.Start()
        ' The action runs on the test's own thread while the polling thread watches. Join then
        ' waits for the polling to finish, so answered is final when it is read.
        action.Invoke()
        user.Join()
        Return answered
    End Function

    <Fact>
    Public Sub ErrorsAreShownAndAnInternalErrorPutsTheReportOnTheClipboard()
        Errors.ShowErrorMessages = True
        Try
            ' Reading a database that is not there must raise an ordinary error box titled
            ' "Fehler" and leave ResourceNotFound as the last reason.
            Assert.True(Answering("Fehler", Sub() Database.Read("/no/such/database")))
            Assert.Equal("ResourceNotFound", CStr(Errors.LastErrorReason))
            ' An empty search text makes Replace fail inside with an ArgumentException. That is
            ' the internal error whose report the clipboard check below reads.
            Assert.True(Answering("Kritischer Fehler", Sub() AdvancedText.Replace("abc", "x", "")))
        Finally
            ' The flag is shared by every test, so it is switched off again even when an assertion
            ' fails.
            Errors.ShowErrorMessages = False
        End Try
        Dim report As String = Clipboard.GetText()
        For Each field As String In {"<Type>System.ArgumentException</Type>", "<Message>", "<Version>0.6.1</Version>", "<DateAndTime>",
                                     "<ComputerName>" & Environment.MachineName & "</ComputerName>", "<OperatingSystem>", "<EnvironmentVariables>",
                                     "<RunningProcesses>", "<UserName>" & Environment.UserName & "</UserName>"}
            Assert.Contains(field, report)
        Next
    End Sub

    <Fact>
    Public Sub WithoutShowErrorMessagesNothingIsShownOrCopied()
        ' The clipboard is primed first, so it can be seen to stay unchanged when no report is
        ' written.
        Clipboard.SetText("left alone")
        Assert.False(Answering("Kritischer Fehler", Sub() AdvancedText.Replace("abc", "x", "")))
        Assert.Equal("left alone", Clipboard.GetText())
    End Sub
End Class
