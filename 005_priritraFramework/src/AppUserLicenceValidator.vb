''' <summary>
''' Checks that granting a user access licence stays within the licence limit of the application.
''' </summary>
Friend NotInheritable Class AppUserLicenceValidator
    Inherits SqlEntityBase

    Public Sub New(ByVal objNode As DataNode)
        MyBase.New(objNode)
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return ""
    End Function

    ''' <summary>
    ''' CanDelete serves as the licence check here. It counts the users who already have access to
    ''' the record's application and compares that count with the licence limit. When the count is
    ''' over the limit it returns False and adds an error message. It returns True when the record
    ''' has no app_id, or when the application lookup does not give exactly one row.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal objNode As DataNode, _
                                        ByVal colMessages As ItemCollection, _
                                        ByVal conn As System.Data.OleDb.OleDbConnection, _
                                        ByVal tran As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim fResult As Boolean = True
        If objNode.HasNamedValue("app_id") Then
            Dim intAppId As Integer = CInt(objNode.GetRawValue("app_id"))
            Dim lstApps As New ApplicationItem(objNode.Owner, EntityList.QualifyListName("SelectedApp"), intAppId)
            lstApps.Load()
            ' The check runs only when the application id matches exactly one application. With
            ' zero or several matches the result stays True.
            If lstApps.Count = 1 Then
                Dim intUsers As Integer
                Dim objRules As AccessRules = CType(CObj(lstApps.GetByKey(CStr(intAppId)).GetRecord()), AccessRules)
                Dim lstUsers As New AppUserAccess(objNode.Owner, EntityList.QualifyListName("AppUsers"), objRules)
                lstUsers.Load()
                intUsers = lstUsers.Count
                ' A newly added record is not yet among the loaded users, so it is counted here.
                ' For example, 3 existing users plus this new one gives 4, which fails against a
                ' limit of 3.
                If objNode.State = RecordState.Added Then
                    intUsers = intUsers + 1
                End If
                ' The limit starts at 1. It is replaced only when the edition is not enterprise
                ' and the UALS feature holds a numeric value. A missing or non-numeric UALS value
                ' leaves the limit at 1.
                Dim intLimit As Integer = 1
                If objRules.IsNotEnterpriseEdition() AndAlso objRules.HasFeature("UALS") Then
                    Dim strLimit As String = objRules.GetFeatureValue("UALS")
                    If IsNumeric(strLimit) Then
                        intLimit = CInt(strLimit)
                    End If
                End If
                If intUsers > intLimit Then
                    fResult = False
                    colMessages.Add(New QueryParameters(MessageKind.Error, ColumnInfo.None, ColumnType.None, _
                                                        DataNode.QualifyWithHash("dummy", "ual"), _
                                                        "You may not grant a User Access Licence to this user because the allowed licence limit of " & CStr(intLimit) & GetUserSuffix(intLimit) & " has already been reached.", _
                                                        objNode))
                End If
            End If
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' Pluralises the limit for the message. A count of exactly 1 gives "limit of 1 user", and any
    ''' other count, including 0, gives forms such as "limit of 5 users".
    ''' </summary>
    Private Function GetUserSuffix(ByVal intCount As Integer) As String
        Dim strSuffix As String
        If intCount = 1 Then
            strSuffix = " user"
        Else
            strSuffix = " users"
        End If
        Return strSuffix
    End Function
End Class
