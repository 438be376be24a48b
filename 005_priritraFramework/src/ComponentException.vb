''' <summary>
''' Indicates that an incompatible type has been used in an operator clause, and that the operator is being passed a value of a type it does not work with
''' </summary>
Friend NotInheritable Class ComponentException
    Inherits AppException

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="aMessage">The details of the error</param>
    ''' <param name="aContext">The current session context</param>
    Public Sub New(ByVal aMessage As String, ByVal aContext As SessionContext)
        ' The message and session context are passed to the base unchanged.
        MyBase.New(aMessage, aContext)
    End Sub

    ''' <summary>
    ''' Constructor with inner exception
    ''' </summary>
    ''' <param name="aMessage">The details of the error</param>
    ''' <param name="aContext">The current session context</param>
    ''' <param name="ex">The inner exception</param>
    Public Sub New(ByVal aMessage As String, ByVal aContext As SessionContext, ByVal ex As Exception)
        ' Passes ex on as the inner exception, so the original error travels with this one.
        MyBase.New(aMessage, aContext, ex)
    End Sub
End Class
