' Shows a contract's text fields as an editable list with one row per text item, ordered by
' sort_order. Each row gets a Field cell for the text type and a Value editor chosen by the row's
' entry mode. Mode "D" gives a drop-down of active items, and "N" gives a numeric editor sized by
' significant figures and decimal places. Any other mode gives a text control limited by
' max_length. The list opens in edit mode, and its first-content, data-bound and refresh hooks do
' nothing.
Imports System.Web.UI.WebControls

Friend NotInheritable Class ContractTextFieldList2
    Inherits ListViewBase

    Public Sub New(ByVal strTitle As String, ByVal entity As DataNode, ByVal context As SessionContext, ByVal screen As ScreenBase)
        MyBase.New(strTitle, EntityList.QualifyListName("ContractTextFields"), entity, True, True, context, screen)
        Me._isEditMode = True
        Me.NewButtonText = "More >>>"
    End Sub

    Protected Overrides Function BuildGroup(ByVal rec As DataNode, ByVal strGroup As String) As Collection
        Dim result As New Collection()
        ' 50 is the limit used for a blank row or when the text type stores no max_length.
        Dim intMaxLength As Integer = 50

        If rec IsNot Nothing AndAlso rec.HasValue(DataNode.QualifyVirtual("cm_contract_text", "max_length")) Then
            intMaxLength = CInt(rec.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "max_length")))
        End If

        result.Add(New ContractValueCell("Field", DataNode.QualifyWithHash("cm_contract_text", "text_type_id"), rec, True, 50, Me.Context, Me.Scripts))
        ' With no record there is no entry mode to inspect, so a plain text control is built with
        ' length 0.
        If rec Is Nothing Then
            result.Add(New TextFieldControl("Value", DataNode.QualifyWithHash("cm_contract_text", "text_value"), rec, True, 0, Me.Context, Me.Scripts))
        ElseIf rec.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString() = "D" Then
            Dim ddValue As SelectionField
            Dim dropDownItems As New DropDownItemTable(Me.Context.GetCurrentConnection(), EntityList.QualifyListName("DropDownItems"))
            Dim intSelectedItem As Nullable(Of Integer)
            ' The drop-down contents depend on the row's text type, so this mode reads the raw
            ' text_type_id.
            Dim intTextTypeId As Integer = CInt(rec.GetRawValue("text_type_id"))
            intSelectedItem = Nothing
            ' The current selection, or Nothing when the row has none, goes to the filter along
            ' with the text type.
            If rec.HasNamedValue("drop_down_item_id") Then
                intSelectedItem = Convert.ToInt32(rec.GetRawValue("drop_down_item_id"))
            End If
            dropDownItems.FilterActiveDropDownItems(intTextTypeId, intSelectedItem)
            dropDownItems.Load()
            ddValue = New SelectionField("Value", DataNode.QualifyWithHash("cm_contract_text", "drop_down_item_id"), rec, True, dropDownItems, Me.Context, Me.Scripts)
            ddValue.ShowPrompt = True
            result.Add(ddValue)
        ElseIf rec.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString() = "N" Then
            Dim intDecimalPlaces As Integer
            ' Significant figures and decimal places are converted with CInt and handed to the
            ' numeric editor as its size rules.
            Dim intSignificantFigures As Integer = CInt(rec.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "significant_figures")))
            intDecimalPlaces = CInt(rec.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "decimal_places")))
            result.Add(New EditableTextField("Value", DataNode.QualifyWithHash("cm_contract_text", "numeric_value"), rec, True, intSignificantFigures, intDecimalPlaces, True, "", Me.Context, Me.Scripts))
        ElseIf intMaxLength = 0 Then
            result.Add(New EditableField("Value", DataNode.QualifyWithHash("cm_contract_text", "text_value"), rec, True, intMaxLength, Me.Context, Me.Scripts))
        Else
            result.Add(New TextFieldControl("Value", DataNode.QualifyWithHash("cm_contract_text", "text_value"), rec, True, intMaxLength, Me.Context, Me.Scripts))
        End If

        Return result
    End Function

    Protected Overrides Function GetFirstContent() As DataNode
        Return Nothing
    End Function

    Protected Overrides Sub OnDataBound()
    End Sub

    Protected Overrides Sub OnRefresh()
    End Sub

    Public Overrides Function GetItems() As IEnumerable
        ' Rows come from the source record's collection ordered by sort_order, which fixes the
        ' display order of the Field/Value pairs.
        Return Me.GetSourceRecord().GetSortedBy(DataNode.QualifyVirtual("cm_contract_text", "sort_order"), True)
    End Function

End Class
