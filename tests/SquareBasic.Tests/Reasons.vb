''' <summary>Checks a member's failure the way a Small Basic program sees it.</summary>
Public Module Reasons
    ''' <summary>The member gives False and leaves this reason as the last error.</summary>
    Public Sub AssertFails(reason As String, member As Func(Of Primitive))
        Dim drain As Primitive = Errors.LastErrorReason
        Assert.False(CBool(member.Invoke()))
        Assert.Equal(reason, CStr(Errors.LastErrorReason))
    End Sub
End Module
