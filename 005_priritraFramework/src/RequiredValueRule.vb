''' <summary>
''' A validation rule holding a single column name as the first entry of Values. CanDelete returns
''' False and calls AddEntry with the row when the table has no value for that column, or when the
''' column's item value is Nothing. Otherwise it returns True. GetDeleteMessage returns a generic
''' required-value message, or, when _fieldName is set, a message with the name from
''' Context.ResolveName(_fieldName) inserted.
''' </summary>
Friend NotInheritable Class RequiredValueRule
    Inherits SqlEntityBase
    Private m_strRequiredMessage As String = "A value is required for this field"
    Private m_strRequiredMessageWithFormat As String = "A value is required for '{0}'"

    Public _fieldName As String = Nothing

    Public Sub New(ByVal a_objTable As DataNode, ByVal a_strColumn As String)
        MyBase.New(a_objTable)
        Values = New ArrayList(1)
        Values.Add(a_strColumn)
    End Sub
    Public Overrides Function CanDelete(ByVal a_objTable As DataNode, ByVal a_objDR As ItemCollection, ByVal a_objConn As System.Data.OleDb.OleDbConnection, ByVal a_objTran As System.Data.OleDb.OleDbTransaction) As Boolean

        Dim blnFieldOK As Boolean = True

        If Not a_objTable.HasValue(Values.Item(0).ToString()) Then
            blnFieldOK = False
            AddEntry(a_objDR)
        ElseIf a_objTable.FindItem(Values.Item(0).ToString(), False).GetValue() Is Nothing Then
            blnFieldOK = False
            AddEntry(a_objDR)
        End If

        Return blnFieldOK

    End Function

    Public Overrides Function GetDeleteMessage() As String
        If String.IsNullOrEmpty(_fieldName) Then
            Return m_strRequiredMessage
        Else
            Return String.Format(m_strRequiredMessageWithFormat, Context.ResolveName(_fieldName))
        End If
    End Function

End Class
