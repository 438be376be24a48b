''' <summary>
''' Wraps a connection failure, keeping the original exception as the inner exception.
''' </summary>
Friend NotInheritable Class DatabaseConnectionException
	Inherits Exception

	Public Sub New(ByVal ecg As Exception)
		MyBase.New("Unable to connect to the database", ecg)
	End Sub

End Class
