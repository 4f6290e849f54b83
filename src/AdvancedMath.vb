' Numeric helpers for Small Basic programs: linear rescaling, random integers and booleans, and
' remainders. RandomNumber produces its result through Map, and each function passes exceptions to
' ThrowError under its own name.
Imports Microsoft.SmallBasic.Library

<SmallBasicType()> Public Module AdvancedMath
    Public Function Map(ByVal Number As Primitive, ByVal In_Min As Primitive, ByVal In_Max As Primitive, ByVal Out_Min As Primitive, ByVal Out_Max As Primitive) As Primitive
        Try
            ' Linear rescale, for example Number 5 in 0..10 onto 0..100 gives (5*100)/10+0 = 50.
            Return (((Number - In_Min) * (Out_Max - Out_Min)) / (In_Max - In_Min)) + Out_Min
        Catch ex As Exception
            ThrowError(ex, "AdvancedMath.Map")
        End Try
    End Function

    Public Function RandomNumber(ByVal Start As Primitive, ByVal [End] As Primitive) As Primitive
        Try
            ' This is the count of integers in the range, and Map stretches a draw of 1.._highest
            ' onto Start..End; with Start 5 and End 10 it is 6, and a draw r becomes r+4.
            Dim _highest As Primitive = Math.Max(Start, [End]) - Math.Min(Start, [End]) + 1
            Return Map(Math.GetRandomNumber(_highest), 1, _highest, Start, [End])
        Catch ex As Exception
            ThrowError(ex, "AdvancedMath.RandomNumber")
        End Try
    End Function

    Public Function RandomBoolean() As Primitive
        Try
            Return Convert.ToBoolean(CType(Math.GetRandomNumber(2), Integer) - 1)
        Catch ex As Exception
            ThrowError(ex, "AdvancedMath.RandomBoolean")
        End Try
    End Function

    Public Function Modulo(ByVal Dividend As Primitive, ByVal Divisor As Primitive) As Primitive
        Try
            ' The operands become Single, and VB Mod keeps the dividend's sign, so -7 Mod 3 gives
            ' -1.
            Return CType(CType(Dividend, Single) Mod CType(Divisor, Single), Double)
        Catch ex As Exception
            ThrowError(ex, "AdvancedMath.Modulo")
        End Try
    End Function
End Module
