''' <summary>
''' Carries an integer error code and an optional payload object; the one-argument constructor
''' stores an empty string as payload, and no constructor passes a Message to the base class.
''' </summary>
Public Class SDException
    Inherits ApplicationException

	Private errorCode As Integer
	Private errorObjects As Object

	Sub New(ByVal errorCode As Integer)
		Me.New(errorCode, "")
	End Sub

	Sub New(ByVal errorCode As Integer, ByVal errorObjects As Object)
		Me.errorCode = errorCode
		Me.errorObjects = errorObjects
	End Sub

	Public Function getErrorCode() As Integer
		Return errorCode
	End Function

	Public Function getErrorObject() As Object
		Return errorObjects
	End Function

End Class
