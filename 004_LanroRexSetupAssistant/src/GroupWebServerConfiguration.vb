' Groups web-server checks under one heading. Its only child is the TaskOsVersion held in a field,
' so the same instance and its last checked status come back on every read of Tasks. GetNewControl
' returns Nothing, so the group offers no panel of its own.
Imports System.Collections.Generic

Class GroupWebServerConfiguration
    Inherits SetupTaskGroup

    Private osVersion As New TaskOsVersion

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        Return Nothing
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return ("Web Server Configuration")
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return ("Ensure your web server is configured correctly")
        End Get
    End Property

    ''' <summary>
    ''' A fresh array is built on each read but always holds that same single child, so the group's
    ''' folded status equals the child's.
    ''' </summary>
    Public Overrides ReadOnly Property Tasks() As SetupTask()
        Get
            Dim taskList As New List(Of SetupTask)

            taskList.Add(osVersion)

            Return taskList.ToArray
        End Get
    End Property

End Class
