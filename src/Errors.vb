' Central error state is shared by the library's modules, whose catch blocks hand exceptions to
' ThrowError along with the calling function's name. User-caused exceptions are recorded in three
' fields, optionally shown in a German message box, and announced through ErrorHappened. Any other
' exception records nothing and raises no event; when messages are enabled it shows a critical box
' and copies a serialized report to the clipboard. The LastError properties can each be read only
' once per recorded error.
Option Strict On
Imports Microsoft.SmallBasic.Library

<SmallBasicType()>
Public Module Errors
    Private __lasterrorreason As String = ""
    Private __lasterrormessage As String = ""
    Private __lasterrorobject As String = ""
    ''' <summary>
    ''' Messages are off by default, so errors stay silent unless a program turns them on.
    ''' </summary>
    Private __showerrormessages As Boolean = False

    Public Event ErrorHappened As Microsoft.SmallBasic.Library.SmallBasicCallback

    Public ReadOnly Property LastErrorReason As Primitive
        Get
            Dim _returnvalue As String = __lasterrorreason
            ' Reading clears the field, so a second read returns False until another user error is
            ' recorded; the same rule holds for the message and object properties.
            __lasterrorreason = ""
            If Not _returnvalue = "" Then
                Return CType(_returnvalue, Primitive)
            Else
                Return Logic.False
            End If
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage As Primitive
        Get
            Dim _returnvalue As String = __lasterrormessage
            __lasterrormessage = ""
            If Not _returnvalue = "" Then
                Return CType(_returnvalue, Primitive)
            Else
                Return Logic.False
            End If
        End Get
    End Property

    Public ReadOnly Property LastErrorObject As Primitive
        Get
            Dim _returnvalue As String = __lasterrorobject
            __lasterrorobject = ""
            If Not _returnvalue = "" Then
                Return CType(_returnvalue, Primitive)
            Else
                Return Logic.False
            End If
        End Get
    End Property

    Public Property ShowErrorMessages As Primitive
        Get
            Return CType(__showerrormessages, Primitive)
        End Get
        Set(value As Primitive)
            Try
                ' A value that cannot become a Boolean is reported through ThrowError, and the
                ' setting keeps its old value.
                __showerrormessages = CType(value, Boolean)
            Catch ex As Exception
                ThrowError(ex, "Errors.ShowErrorMessages")
            End Try
        End Set
    End Property

    Public Sub ThrowError(ByVal ex As Exception, ByVal ObjectName As String)
        If TypeOf ex Is UserCausedException Then
            Dim NewException As UserCausedException = CType(ex, UserCausedException)
            __lasterrorreason = NewException.Reason.ToString
            __lasterrormessage = NewException.Message
            __lasterrorobject = ObjectName
            If __showerrormessages Then _
                MsgBox("Ein Fehler ist aufgetreten!" & vbCr & vbCr & "Name: " & __lasterrorreason & vbCr & "Meldung: " & __lasterrormessage & vbCr & "Funktion oder Eigenschaft: " & __lasterrorobject & vbCr & "Mögliche Lösungsversuche: " & NewException.Solution, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Fehler")
            ' Handlers read the LastError properties to learn what happened, and the event fires
            ' whether or not a message box was shown.
            RaiseEvent ErrorHappened()
        Else
            If __showerrormessages Then
                MsgBox("Ein interner Fehler ist aufgetreten, welcher entweder durch das System, durch Sie, oder einen Fehler in der Programmierung von SquareBasic verursacht wurde." & vbCr & "Sollten Sie den Fehler nicht lösen können, teilen Sie bitte den aktuellen Inhalt ihrer Zwischenablage an support@squarebasic.example zusammen mit ihrem Programmquelltext mit." & vbCr & vbCr & "Name: " & ex.GetType().Name & vbCr & "Meldung: " & ex.Message & vbCr & "Funktion oder Eigenschaft: " & ObjectName, MsgBoxStyle.Critical, "Kritischer Fehler")
                Try
                    ' Clipboard failures are swallowed, so a failed copy does not raise a second
                    ' exception out of ThrowError.
                    My.Computer.Clipboard.SetText(Serialize(New ErrorReport(ex, ObjectName)))
                Catch exc As Exception

                End Try
            End If
        End If
    End Sub
End Module
