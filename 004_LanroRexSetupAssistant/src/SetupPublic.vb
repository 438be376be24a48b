''' <summary>
''' Creates a new setup assistant form on each call, returned typed as Object.
''' </summary>
Public Module SetupPublic
    Public Function newMainform() As Object
        Return New frmSetupAssistant
    End Function
End Module
