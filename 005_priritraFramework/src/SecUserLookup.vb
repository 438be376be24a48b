''' <summary>
''' Looks up active users from sec_user, with caching turned off.
''' </summary>
Friend NotInheritable Class SecUserLookup
	Inherits CriteriaLookup

	Public Sub New(ByVal lookupName As String)
		MyBase.New(lookupName, DataNode.QualifyWithHash("app_user_access", "user_id"), "sec_user", "user_id", "active")
		_cacheEnabled = False
	End Sub
End Class
