' Captures a caught exception's type, message, source and stack trace together with version, time,
' machine, operating system, environment, process and user details, all gathered in the
' ErrorReport constructor. Each optional section is collected in its own Try block whose errors
' are swallowed, so one failing section leaves its field Nothing or partly filled while later
' sections still run.
Imports System.DirectoryServices.AccountManagement
Imports Microsoft.SmallBasic.Library

Public Structure ErrorReport

    Public Type As String
    Public Message As String
    Public Source As String
    Public StackTrace As String

    Public Version As String
    Public DateAndTime As Date
    Public ComputerName As String
    Public UserName As String
    Public CustomerName As String
    Public OperatingSystem As List(Of StringPair)
    Public EnvironmentVariables As List(Of StringPair)
    Public RunningProcesses As List(Of String)

    Public Sub New(ByVal ex As Exception, ByVal ObjectName As String)
        Type = ex.GetType.ToString
        Message = ex.Message
        Source = ex.Source
        StackTrace = ex.StackTrace

        Version = SquareVersion
        DateAndTime = Now
        ComputerName = My.Computer.Name

        Try
            OperatingSystem = New List(Of StringPair)
            OperatingSystem.Add(New StringPair("FullName", My.Computer.Info.OSFullName))
            OperatingSystem.Add(New StringPair("Platform", My.Computer.Info.OSPlatform))
            OperatingSystem.Add(New StringPair("Version", My.Computer.Info.OSVersion))
        Catch ex2 As Exception

        End Try

        Try
            ' Keys and values are read in two separate passes over GetEnvironmentVariables and
            ' then matched by position.
            Dim k As List(Of String) = New List(Of String)
            Dim v As List(Of String) = New List(Of String)
            EnvironmentVariables = New List(Of StringPair)

            For Each EV As String In Environment.GetEnvironmentVariables.Keys
                k.Add(EV)
            Next

            For Each EV As String In Environment.GetEnvironmentVariables.Values
                v.Add(EV)
            Next

            ' Pairs by index only up to the shorter list, so 30 keys and 29 values give 29 pairs.
            For n As Integer = 0 To CInt(Math.Min(k.Count, v.Count) - 1)
                EnvironmentVariables.Add(New StringPair(k(n), v(n)))
            Next
        Catch ex2 As Exception

        End Try

        Try
            RunningProcesses = New List(Of String)

            For Each PS As Diagnostics.Process In Diagnostics.Process.GetProcesses
                RunningProcesses.Add(PS.ProcessName)
            Next
        Catch ex2 As Exception

        End Try

        Try
            ' If the current principal can't be read, both user fields stay Nothing.
            UserName = UserPrincipal.Current.Name
            CustomerName = UserPrincipal.Current.DisplayName
        Catch ex2 As Exception

        End Try

    End Sub

End Structure

''' <summary>
''' Key-value holder for the operating-system and environment-variable lists.
''' </summary>
Public Structure StringPair
    Public Key As String
    Public Value As String

    Public Sub New(ByVal Key As String, ByVal Value As String)
        Me.Key = Key
        Me.Value = Value
    End Sub
End Structure
