''' <summary>
''' A numbered item from the app_menu_item table.
''' </summary>
Friend NotInheritable Class AppMenuItem
    Inherits DataFieldBase

#Region "Constructors"
    ''' <summary>
    ''' Create a new item for the app_menu_item table.
    ''' </summary>
    ''' <param name="dtr">Data source reader positioned on the data record.</param>
    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal dtr As System.Data.IDataReader)
        ' The reader must already be positioned on the row to load.
        MyBase.New(oclConnection, "app_menu_item", dtr)
    End Sub

    Public Sub New(ByVal oclConnection As DbConnectionSettings)
        MyBase.New(oclConnection, "app_menu_item")
    End Sub
#End Region

#Region "CodeTables"
    ''' <summary>
    ''' A blank record is used when adding a new menu item.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New MenuItemRecord(Connection)
    End Function

    ''' <summary>
    ''' Create a new record and set the data for it.
    ''' </summary>
    ''' <param name="dtr">The datareader with the data (positioned on the correct row).</param>
    Protected Overrides Function CreateRecord(ByVal dtr As System.Data.IDataReader) As DataNode
        Return New MenuItemRecord(Connection, dtr)
    End Function
#End Region

    ''' <summary>
    ''' Get the column name for this code.
    ''' </summary>
    ''' <returns>The column name for this code.</returns>
    Public Overrides Function GetKeyName() As String
        ' Menu items are keyed by menu_item_no in its qualified form.
        Return DataNode.QualifyWithHash("app_menu_item", "menu_item_no")
    End Function

End Class
