''' <summary>
''' Row wrapper for the cm_drop_down_item table. Both constructors bind to that table, either empty
''' or from a data reader. The factory overrides build DropDownItem2 records in the same two ways.
''' </summary>
Friend NotInheritable Class DropDownItem
  Inherits DataFieldBase

  Public Sub New(ByVal p_cmp As DbConnectionSettings, ByVal theReader As IDataReader)
    MyBase.New(p_cmp, "cm_drop_down_item", theReader)
  End Sub

  Public Sub New(ByVal p_cmp As DbConnectionSettings)
    MyBase.New(p_cmp, "cm_drop_down_item")
  End Sub

  Protected Overrides Function CreateEmptyRecord() As DataNode

    Return New DropDownItem2(Me.Connection)

  End Function

  Protected Overrides Function CreateRecord(ByVal theReader As IDataReader) As DataNode

    Return New DropDownItem2(Me.Connection, theReader)

  End Function

  Public Overrides Function GetKeyName() As String

    ' The key is drop_down_item_id, qualified with its table name.
    Return DataNode.QualifyWithHash("cm_drop_down_item", "drop_down_item_id")

  End Function

End Class
