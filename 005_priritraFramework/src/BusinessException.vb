''' <summary>
''' Signals denied access to a named lock, naming that lock in its message.
''' </summary>
Friend Class BusinessException
    Inherits SecurityException

    Public Sub New(ByVal pLockingProcess As String, ByVal pLockName As String)
        MyBase.New(pLockingProcess, "Access Denied for lock: " & pLockName, "AccessDeniedException")
    End Sub
End Class
