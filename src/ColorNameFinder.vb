''' <summary>
''' Names a colour by the known colour nearest to it in red, green and blue, so that scripts get a
''' name such as "Red" instead of numbers. System colours and Transparent are left out, and of
''' two known colours with one value the first in KnownColor's order wins ("Aqua" before "Cyan").
''' </summary>
Public Module ColorNameFinder
    Public Function GetNearestName(value As Color) As String
        Dim nearest As String = Nothing
        Dim best As Integer = Integer.MaxValue
        For Each known As KnownColor In [Enum].GetValues(GetType(KnownColor))
            Dim candidate As Color = Color.FromKnownColor(known)
            If candidate.IsSystemColor OrElse candidate.A < 255 Then Continue For
            Dim dr As Integer = CInt(candidate.R) - value.R
            Dim dg As Integer = CInt(candidate.G) - value.G
            Dim db As Integer = CInt(candidate.B) - value.B
            Dim distance As Integer = dr * dr + dg * dg + db * db
            If distance < best Then
                best = distance
                nearest = candidate.Name
            End If
        Next
        Return nearest
    End Function
End Module
