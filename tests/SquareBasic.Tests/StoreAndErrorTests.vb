<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Jobs 5, 6 and 23: the file store, the last error and the public helpers.</summary>
Public Class StoreAndErrorTests
    <Fact>
    Public Sub DatabaseWritesAndReadsBack()
        Dim path As String = IO.Path.GetTempFileName()
        ' The text comes back with its line break intact.
        Assert.True(CBool(Database.Write("line one" & vbLf & "line two", path)))
        Assert.Equal("line one" & vbLf & "line two", CStr(Database.Read(path)))
    End Sub

    <Fact>
    Public Sub ReadingAMissingDatabaseIsResourceNotFound()
        AssertFails("ResourceNotFound", Function() Database.Read(IO.Path.Combine(IO.Path.GetTempPath(), "no-such-database.txt")))
    End Sub

    <Fact>
    Public Sub LastErrorIsFilledRaisedAndClearedOnRead()
        Dim raised As Integer = 0
        ' Counting through a handler shows whether the event fired; Finally detaches it even if
        ' ThrowError throws.
        Dim handler As SmallBasicCallback = Sub() raised += 1
        AddHandler Errors.ErrorHappened, handler
        Try
            Errors.ThrowError(New UserCausedException(UserExceptionCause.ObjectNotFound, "gone"), "Test.Caller")
        Finally
            RemoveHandler Errors.ErrorHappened, handler
        End Try
        ' One ThrowError raises ErrorHappened exactly once.
        Assert.Equal(1, raised)
        Assert.Equal("ObjectNotFound", CStr(Errors.LastErrorReason))
        Assert.Equal("gone", CStr(Errors.LastErrorMessage))
        Assert.Equal("Test.Caller", CStr(Errors.LastErrorObject))
        ' Each property empties on reading, so a second read of all three gives False.
        Assert.False(CBool(Errors.LastErrorReason))
        Assert.False(CBool(Errors.LastErrorMessage))
        Assert.False(CBool(Errors.LastErrorObject))
    End Sub

    <Fact>
    Public Sub InternalErrorLeavesNoLastError()
        ' Emptying the reason first means a False afterwards can only reflect the Replace call.
        Dim drain As Primitive = Errors.LastErrorReason
        Assert.False(CBool(Errors.ShowErrorMessages))
        ' An empty search text must leave no reason behind.
        AdvancedText.Replace("abc", "x", "")
        Assert.False(CBool(Errors.LastErrorReason))
    End Sub

    <Fact>
    Public Sub PublicHelpersEncodeAndSerialize()
        ' Space and exclamation mark become percent escapes; passing True turns a space into a
        ' plus instead.
        Assert.Equal("a%20b%21", Tools.URLEncode("a b!"))
        Assert.Equal("a+b", Tools.URLEncode("a b", True))
        Assert.Equal("%09%0A", Tools.URLEncode(vbTab & vbLf))
        ' A StringPair serializes to XML with Key and Value elements.
        Dim xml As String = Tools.Serialize(New StringPair("Key1", "Value1"))
        Assert.Contains("<Key>Key1</Key>", xml)
        Assert.Contains("<Value>Value1</Value>", xml)
    End Sub
End Class
