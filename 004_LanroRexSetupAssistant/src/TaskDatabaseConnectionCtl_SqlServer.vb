''' <summary>
''' Layout and controls live in the designer-generated half of this class.
''' </summary>
Friend Class TaskDatabaseConnectionCtl_SqlServer

    Friend Sub ShowConnectionDetails()

    End Sub
End Class
