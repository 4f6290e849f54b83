' Stand-in for the Small Basic runtime's Primitive, written from this project's callers: a value
' that is text, a number, a boolean or an array (a map of Primitive to Primitive).
Imports System.Collections.Generic
Imports System.Globalization

Namespace Microsoft.SmallBasic.Library
    Public Structure Primitive
        Private ReadOnly _text As String
        Private ReadOnly _map As Dictionary(Of Primitive, Primitive)

        Public Sub New(text As String)
            _text = If(text, "")
        End Sub

        Public Sub New(map As Dictionary(Of Primitive, Primitive))
            _map = map
        End Sub

        Public Shared Function ConvertFromMap(map As Dictionary(Of Primitive, Primitive)) As Primitive
            Return New Primitive(map)
        End Function

        Public Shared Function ConvertToBoolean(value As Primitive) As Boolean
            Return String.Equals(value.ToString(), "True", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetItemCount() As Primitive
            Return If(_map Is Nothing, 0, _map.Count)
        End Function

        Friend Function ContainsKey(index As Primitive) As Boolean
            Return _map IsNot Nothing AndAlso _map.ContainsKey(index)
        End Function

        ''' <summary>An index not in the array gives an empty value.</summary>
        Default Public ReadOnly Property Item(index As Primitive) As Primitive
            Get
                Dim value As Primitive = Nothing
                ' Only a value built from a map can be indexed here. Text such as "1=a;2=b;" gives
                ' an empty value for every index and 0 from GetItemCount, whereas Small Basic
                ' reads such text as an array.
                If _map IsNot Nothing AndAlso _map.TryGetValue(index, value) Then Return value
                Return New Primitive("")
            End Get
        End Property

        Private Function TryNumber(ByRef number As Double) As Boolean
            Return _map Is Nothing AndAlso Double.TryParse(ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, number)
        End Function

        Private Function AsNumber() As Double
            Dim number As Double
            If TryNumber(number) Then Return number
            Return 0
        End Function

        Public Overrides Function ToString() As String
            If _map Is Nothing Then Return If(_text, "")
            Dim text As New System.Text.StringBuilder
            For Each pair In _map
                text.Append(pair.Key.ToString()).Append("="c).Append(pair.Value.ToString()).Append(";"c)
            Next
            Return text.ToString()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Primitive Then Return False
            Dim other As Primitive = CType(obj, Primitive)
            Dim a, b As Double
            If TryNumber(a) AndAlso other.TryNumber(b) Then Return a = b
            Return String.Equals(ToString(), other.ToString(), StringComparison.Ordinal)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim number As Double
            If TryNumber(number) Then Return number.GetHashCode()
            Return ToString().GetHashCode()
        End Function

        Private Shared Function FromNumber(number As Double) As Primitive
            Return New Primitive(number.ToString("R", CultureInfo.InvariantCulture))
        End Function

        Public Shared Operator +(a As Primitive, b As Primitive) As Primitive
            Dim x, y As Double
            If a.TryNumber(x) AndAlso b.TryNumber(y) Then Return FromNumber(x + y)
            Return New Primitive(a.ToString() & b.ToString())
        End Operator

        Public Shared Operator -(a As Primitive, b As Primitive) As Primitive
            Return FromNumber(a.AsNumber() - b.AsNumber())
        End Operator

        Public Shared Operator *(a As Primitive, b As Primitive) As Primitive
            Return FromNumber(a.AsNumber() * b.AsNumber())
        End Operator

        Public Shared Operator /(a As Primitive, b As Primitive) As Primitive
            Return FromNumber(a.AsNumber() / b.AsNumber())
        End Operator

        Public Shared Operator &(a As Primitive, b As Primitive) As Primitive
            Return New Primitive(a.ToString() & b.ToString())
        End Operator

        Public Shared Operator =(a As Primitive, b As Primitive) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As Primitive, b As Primitive) As Boolean
            Return Not a.Equals(b)
        End Operator

        Public Shared Widening Operator CType(value As String) As Primitive
            Return New Primitive(value)
        End Operator

        Public Shared Widening Operator CType(value As Integer) As Primitive
            Return FromNumber(value)
        End Operator

        Public Shared Widening Operator CType(value As Single) As Primitive
            Return New Primitive(value.ToString("R", CultureInfo.InvariantCulture))
        End Operator

        Public Shared Widening Operator CType(value As Double) As Primitive
            Return FromNumber(value)
        End Operator

        Public Shared Widening Operator CType(value As Boolean) As Primitive
            Return New Primitive(If(value, "True", "False"))
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As String
            Return value.ToString()
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As Double
            Return value.AsNumber()
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As Single
            Return CSng(value.AsNumber())
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As Integer
            Return CInt(value.AsNumber())
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As UInteger
            Return CUInt(value.AsNumber())
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As Byte
            Return CByte(value.AsNumber())
        End Operator

        Public Shared Narrowing Operator CType(value As Primitive) As Boolean
            Return ConvertToBoolean(value)
        End Operator
    End Structure
End Namespace
