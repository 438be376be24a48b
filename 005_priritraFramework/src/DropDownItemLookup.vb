''' <summary>
''' Turns a drop-down item id into its display text. It reads the cm_drop_down_item row with that
''' id, builds a DropDownItem2 from it and returns that object's GetSourceTag.
''' </summary>
Friend NotInheritable Class DropDownItemLookup
    Inherits CachedLookup

    Public Sub New(ByVal strTable As String)
        MyBase.New(DataNode.QualifyWithHash(strTable, "drop_down_item_id"))

    End Sub

    Protected Overrides Function ResolveValue(ByVal eByVal As Object, ByVal eCurRow As DataNode) As String
        Dim ofDataCache As QueryBuilder = New QueryBuilder(eCurRow.Owner)

        ' eByVal must convert to Integer. An id with no matching row gives an empty string.
        Dim dpDropDownItem As System.Data.IDataReader = ofDataCache.ReadByNumber("cm_drop_down_item", "drop_down_item_id", CInt(eByVal))

        Dim strEnded As String = ""
        If dpDropDownItem.Read Then
            Dim dropDownItem As New DropDownItem2(eCurRow.Owner, dpDropDownItem)
            strEnded = dropDownItem.GetSourceTag()
        End If

        dpDropDownItem.Close()

        Return strEnded
    End Function

End Class
