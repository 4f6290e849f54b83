' Supplies Small Basic boolean values: True and False return Visual Basic booleans as Primitive,
' and Not negates its argument after CBool.
Imports Microsoft.SmallBasic.Library

<SmallBasicType()>
Public Module Logic

    Public ReadOnly Property [True] As Primitive
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property [False] As Primitive
        Get
            Return False
        End Get
    End Property

    Public Function [Not](Statement As Primitive) As Primitive
        Return Not CBool(Statement)
    End Function

End Module
