''' <summary>
''' Checks that a column holds either "Y" or "N".
''' </summary>
Friend NotInheritable Class YesNoValidator
    Inherits SqlEntityBase

    Public Sub New(ByVal objNode As DataNode, ByVal strColumn As String)
        MyBase.New(objNode)
        ' The column name is kept as the single entry of Values, and CanDelete reads it back as
        ' Values(0).
        Values = New System.Collections.ArrayList(1)
        Values.Add(strColumn)
    End Sub

    ''' <summary>
    ''' CanDelete acts as the Yes/No check. It returns False when the column has no value or holds
    ''' anything other than "Y" or "N", so an empty string also fails.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal objNode As DataNode, _
                                        ByVal colMessages As ItemCollection, _
                                        ByVal conn As System.Data.OleDb.OleDbConnection, _
                                        ByVal tran As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim fResult As Boolean = True
        If objNode.HasValue(Values(0).ToString()) Then
            Dim strValue As String
            strValue = objNode.GetStringOrEmpty(Values(0).ToString())
            If strValue <> "Y" And strValue <> "N" Then
                fResult = False
            End If
        Else
            fResult = False
        End If
        ' Only a failing check adds an entry to colMessages. A passing check leaves the collection
        ' as it was.
        If Not fResult Then
            AddEntry(colMessages)
        End If
        Return fResult
    End Function

    Public Overrides Function GetDeleteMessage() As String
        Return "Please select either ""Yes"" or ""No"""
    End Function
End Class
