''' <summary>
''' These are the reasons for an exception.
''' </summary>
Public Enum UserExceptionCause As Byte
	''' <summary>
	''' If you encounter an Object which shouldn't throw an Exception, Throw this one and give a friendly message.
	''' </summary>
	ObjectNotFound
	''' <summary>
	''' If you encounter an Object, of which type your code can't handle and shouldn't throw an Exception, Throw this one and give a friendly message.
	''' </summary>
	ObjectTypeInvalid
	''' <summary>
	''' If you wanted to create or load a new Object but it already exists, Throw this one and give a firendly message.
	''' </summary>
	ObjectExistsAlready
	ImageNotFound
	''' <summary>
	''' Sound raises this when a music or effect member is used before anything has been loaded.
	''' </summary>
	InitializationInvalid
	''' <summary>
	''' If you encounter a missing Resource, which shouldn't throw an Exception, Throw this one and give a friendly message.
	''' </summary>
	ResourceNotFound
	''' <summary>
	''' If you encounter a corrupted Resource, which shouldn't throw an Exception, Throw this one and give a friendly message.
	''' </summary>
	ResourceInvalid
	ParameterInvalid
	FontNotFound
End Enum
''' <summary>
''' Adds a Reason and a Solution hint to the message, so errors can tell learners what went
''' wrong and how to fix it.
''' </summary>
Public Class UserCausedException
	Inherits Exception
	Private __reason As UserExceptionCause
	Private __solution As String
	Public Overridable ReadOnly Property Reason() As UserExceptionCause
		Get
			Return __reason
		End Get
	End Property
	Public Overridable ReadOnly Property Solution() As String
		Get
			Return __solution
		End Get
	End Property

	''' <summary>
	''' The default Solution is the text "None", not Nothing, so Solution is non-null unless a
	''' caller passes Nothing.
	''' </summary>
	Public Sub New(Reason As UserExceptionCause, Message As String, Optional Solution As String = "None")
		MyBase.New(Message)
		Me.__reason = Reason
		Me.__solution = Solution
	End Sub
End Class
