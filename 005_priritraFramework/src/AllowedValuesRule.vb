''' <summary>
''' Checks that one field of a DataNode holds one of a fixed set of codes, each paired with a
''' display label. The constructor stores the field name as the single entry of Values and builds
''' ValueMap from the parallel Codes and Labels arrays. CanDelete, IsAllowedValue and GetLabel all
''' look values up in that map, and both messages list the labels in array order.
''' </summary>
Friend Class AllowedValuesRule
    Inherits SqlEntityBase
    Protected ValueMap As Hashtable
    Protected Codes() As String
    Protected Labels() As String
    Public Sub New(ByVal p As DataNode, ByVal t As String, ByVal validinternal() As String, ByVal validdisplayed() As String)
        MyBase.New(p)
        Values = New ArrayList(5)
        Values.Add(t)
        Codes = validinternal
        Labels = validdisplayed
        ValueMap = New Hashtable
        ' Codes and Labels are read by the same index, so Labels needs at least as many elements
        ' as Codes, and a repeated code makes Hashtable.Add throw.
        For i As Integer = Codes.GetLowerBound(0) To Codes.GetUpperBound(0)
            ValueMap.Add(Codes(i), Labels(i))
        Next
    End Sub
    Public Overrides Function CanDelete(ByVal t As DataNode, ByVal transaction As ItemCollection, ByVal cn As System.Data.OleDb.OleDbConnection, ByVal ct As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim value As String

        ' Values(0) is the field name that was passed to the constructor.
        value = CStr(t.GetItemValue(Values(0).ToString))
        CanDelete = IsAllowedValue(value)
        If Not CanDelete Then
            Dim buf As New System.Text.StringBuilder(300)
            ' The first label is written without a separator and each later one gets ", ", so
            ' labels A, B, C end the text as "A, B, C".
            buf.Append("This must be from the following values; " & Labels(Labels.GetLowerBound(0)))
            For i As Integer = Labels.GetLowerBound(0) + 1 To Labels.GetUpperBound(0)
                buf.Append(", " & Labels(i))
            Next
            ' The failure is recorded by adding to the caller's collection rather than by
            ' throwing, and the function still returns False.
            transaction.Add(New QueryParameters(MessageKind.Fail, _
                                                Nothing, _
                                                ColumnType.Validation, _
                                                Values(0).ToString, _
                                                buf.ToString, _
                                                t))
        End If
    End Function
    Protected Function IsAllowedValue(ByVal value As String) As Boolean
        Return ValueMap.ContainsKey(value)
    End Function
    Protected Function GetLabel(ByVal value As String) As String
        If ValueMap.ContainsKey(value) Then
            GetLabel = ValueMap(value)
        Else
            GetLabel = ""
        End If
    End Function
    Public Overrides Function GetDeleteMessage() As String
        Dim buf As New System.Text.StringBuilder(500)
        For idx As Integer = Codes.GetLowerBound(0) To Codes.GetUpperBound(0)
            Dim extField As String = Labels(idx)
            Dim intfield As String = Codes(idx)
            If buf.Length = 0 Then
                buf.Append(extField)
            Else
                buf.Append(", " & extField)
            End If
            ' Each label is followed by its code in brackets, for example "Open (O), Closed (C)".
            buf.Append(" (" & intfield & ")")
        Next
        Return "Please select one of the following values: " & buf.ToString
    End Function
End Class
