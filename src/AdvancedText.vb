' String helpers for Small Basic cover plain replace, split and join, plus regular-expression
' replace, match and group extraction. List results are Small Basic arrays built from a dictionary
' keyed 0, 1, 2 and converted with Primitive.ConvertFromMap, and Join reads that key order back.
' Each regex function compiles its pattern inside an inner Try, so a bad pattern becomes a
' ParameterInvalid UserCausedException. The outer catch hands everything to ThrowError and, in
' most functions, returns False.
Imports Microsoft.SmallBasic.Library
Imports System.Text.RegularExpressions

<SmallBasicType()>
Public Module AdvancedText
    ''' <summary>
    ''' The parameter order is Text, Replacement, Search, so the replacement comes before the text
    ''' being sought; every occurrence is replaced, case-sensitively.
    ''' </summary>
    Public Function Replace(ByVal Text As Primitive, ByVal Replacement As Primitive, ByVal Search As Primitive) As Primitive
        Try
            Return CType(Text, String).Replace(CType(Search, String), CType(Replacement, String))
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.Replace")
        End Try
    End Function

    Public Function Split(ByVal Text As Primitive, ByVal Delimiter As Primitive) As Primitive
        Try
            ' CChar keeps only the first character of Delimiter, so splitting "a;;b" on ";;"
            ' splits on ";" and yields "a", "", "b".
            Dim ItemList() As String = CType(Text, String).Split(CChar(CType(Delimiter, String)))
            Dim retMap As New Collections.Generic.Dictionary(Of Primitive, Primitive)
            For Each item As String In ItemList
                ' Keys come from the running count, giving 0-based indices, so "a,b" becomes {0:
                ' a, 1: b}.
                retMap.Add(retMap.Count, item)
            Next
            Return Primitive.ConvertFromMap(retMap)
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.Split")
            Return Logic.False
        End Try
    End Function

    Public Function Join(ByVal List As Primitive, ByVal Delimiter As Primitive) As Primitive
        Try
            Dim ReturnString As String = ""
            Dim LoopDelimiter As String = CType(Delimiter, String)
            ' The list's keys run from 0, as Split gives them, or from 1, as in a Small Basic array.
            Dim First As Integer = If(CBool(Microsoft.SmallBasic.Library.Array.ContainsIndex(List, 0)), 0, 1)
            ' The loop walks GetItemCount consecutive keys from First, so the keys must be
            ' contiguous; a 0-based list of 3 items reads keys 0 to 2.
            For i As Integer = First To First + CType(List.GetItemCount(), Integer) - 1
                ' The delimiter goes between items only once the result is non-empty, so items a,
                ' b, c with "-" give "a-b-c".
                If Not ReturnString = "" Then
                    ReturnString &= LoopDelimiter
                    ReturnString &= CType(List.Item(i), String)
                Else
                    ReturnString = CType(List.Item(i), String)
                End If
            Next
            Return ReturnString
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.Join")
            Return Logic.False
        End Try
    End Function

    Public Function RegexReplace(ByVal Text As Primitive, ByVal Replacement As Primitive, ByVal Pattern As Primitive) As Primitive
        Try
            Dim compiledRegex As Regex
            Try
                compiledRegex = New Regex(CType(Pattern, String))
            Catch _exp As Exception
                ' Turning a constructor failure into a UserCausedException lets ThrowError record
                ' it as a user error with a reason, a message and the hint, rather than as an
                ' internal failure.
                Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Regex '" & CType(Pattern, String) & "' is invalid!", "Have one more look at your Regex! I know Regex is a hard business!")
            End Try
            Return compiledRegex.Replace(CType(Text, String), CType(Replacement, String))
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.RegexReplace")
            Return Logic.False
        End Try
    End Function

    Public Function RegexReplaceRange(ByVal Text As Primitive, ByVal Replacement As Primitive, ByVal Pattern As Primitive, ByVal Start As Primitive, ByVal Count As Primitive) As Primitive
        Try
            Dim compiledRegex As Regex
            Try
                compiledRegex = New Regex(CType(Pattern, String))
            Catch _exp As Exception
                Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Regex '" & CType(Pattern, String) & "' is invalid!", "Have one more look at your Regex! I know Regex is a hard business!")
            End Try
            ' Count caps how many matches are replaced, and Start is the character index where
            ' scanning begins; .NET treats a Count of -1 as no limit.
            Return compiledRegex.Replace(CType(Text, String), CType(Replacement, String), CType(Count, Integer), CType(Start, Integer))
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.RegexReplaceRange")
            Return Logic.False
        End Try
    End Function

    Public Function RegexMatches(ByVal Text As Primitive, ByVal Pattern As Primitive) As Primitive
        Try
            Dim compiledRegex As Regex
            Try
                compiledRegex = New Regex(CType(Pattern, String))
            Catch _exp As Exception
                Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Regex '" & CType(Pattern, String) & "' is invalid!", "Have one more look at your Regex! I know Regex is a hard business!")
            End Try
            Dim matches As MatchCollection = compiledRegex.Matches(CType(Text, String))
            Dim returnHash As New Collections.Generic.Dictionary(Of Primitive, Primitive)
            For Each m As Match In matches
                If m.Success Then
                    ' Each matched substring goes under the next 0-based key, so text with no
                    ' matches gives an empty array.
                    returnHash.Add(returnHash.Count, m.Value)
                End If
            Next
            Return Primitive.ConvertFromMap(returnHash)
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.RegexMatches")
            Return Logic.False
        End Try
    End Function

    Public Function RegexGroups(ByVal Text As Primitive, ByVal Pattern As Primitive) As Primitive
        Try
            Dim compiledRegex As Regex
            Try
                compiledRegex = New Regex(CType(Pattern, String))
            Catch _exp As Exception
                Throw New UserCausedException(UserExceptionCause.ParameterInvalid, "The Regex '" & CType(Pattern, String) & "' is invalid!", "Have one more look at your Regex! I know Regex is a hard business!")
            End Try
            ' Only the first match is examined; later matches are ignored.
            Dim firstMatch As Match = compiledRegex.Match(CType(Text, String))
            If firstMatch.Success Then
                Dim returnHash As New Collections.Generic.Dictionary(Of Primitive, Primitive)
                ' Group 0 is the whole match, so key 0 holds it and the captures follow. Groups
                ' that did not take part are skipped, so later ones move down a key: "a(x)?(b)" on
                ' "ab" gives {0: ab, 1: b}.
                For Each gr As Group In firstMatch.Groups
                    If gr.Success Then
                        returnHash.Add(returnHash.Count, gr.Value)
                    End If
                Next
                Return Primitive.ConvertFromMap(returnHash)
            Else
                ' No match returns False without calling ThrowError, so the error state is left as
                ' it was.
                Return Logic.False
            End If
        Catch ex As Exception
            ThrowError(ex, "AdvancedText.RegexGroups")
            Return Logic.False
        End Try
    End Function

    Public Function RegexCheckValidity(ByVal Pattern As Primitive) As Primitive
        Try
            ' Only construction is attempted and no text is matched; a failure reaches no
            ' ThrowError, so error state and ErrorHappened stay untouched.
            Dim test As New Regex(CType(Pattern, String))
            Return Logic.True
        Catch _exp As Exception
            Return Logic.False
        End Try
    End Function
End Module
