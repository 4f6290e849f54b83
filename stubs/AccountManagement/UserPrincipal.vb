' Stand-in for the Windows account directory's UserPrincipal: the user this process runs as, taken
' from this machine's own account.
Namespace System.DirectoryServices.AccountManagement
    Public Class UserPrincipal
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String

        Private Sub New(name As String, displayName As String)
            Me.Name = name
            Me.DisplayName = displayName
        End Sub

        Public Shared ReadOnly Property Current As UserPrincipal
            Get
                Return New UserPrincipal(Environment.UserName, Environment.UserName)
            End Get
        End Property
    End Class
End Namespace
