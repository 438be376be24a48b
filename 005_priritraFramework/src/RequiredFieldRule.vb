''' <summary>
''' This will assert that a value was present for the current attribute.
''' </summary>
Friend NotInheritable Class RequiredFieldRule
    Inherits SqlEntityBase

    Public MessageTemplate As String = "A value is required for this field"
    Public FieldName As String = Nothing

    Public Sub New(ByVal node As DataNode, ByVal schemaFieldId As String)
        MyBase.New(node)
        ' Values holds only the schema field id, and CanDelete reads it back as Values(0) to pick
        ' the item to check.
        Values = New ArrayList(1)
        Values.Add(schemaFieldId)
    End Sub

    ''' <summary>
    ''' Fails when the node has no value for the field, or when that value's string form is empty,
    ''' and in that case adds this rule to v through AddEntry before returning False.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal ce As DataNode, ByVal v As ItemCollection, _
                                     ByVal con As System.Data.OleDb.OleDbConnection, _
                                     ByVal trans As System.Data.OleDb.OleDbTransaction) As Boolean

        Dim valid As Boolean = True
        If ce.HasValue(Me.Values(0).ToString()) Then
            Dim result As String = ce.GetItemValue(Me.Values(0).ToString()).ToString()
            If result.Length = 0 Then
                valid = False
            End If
        Else
            valid = False
        End If
        If Not valid Then
            AddEntry(v)
        End If
        Return valid
    End Function

    Public Overrides Function GetDeleteMessage() As String
        If Not FieldName Is Nothing Then
            ' The default MessageTemplate has no {0} placeholder, so the resolved field name only
            ' shows up if a caller sets a template that contains one.
            Return String.Format(Me.MessageTemplate, Me.Context.ResolveName(FieldName))
        Else
            Return String.Format(Me.MessageTemplate, Me.Context.GetSourceTag())
        End If
    End Function


End Class
