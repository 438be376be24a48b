Imports System.Data.OleDb
Imports System.Text.RegularExpressions

''' <summary>
''' Validation hooked into CanDelete, with the checked field name held as Values(0).
''' </summary>
Friend NotInheritable Class EmailListValidator
    Inherits SqlEntityBase

    ''' <summary>
    ''' Set by CanDelete only when validation fails and returned by GetDeleteMessage; a later
    ''' passing check does not reset it.
    ''' </summary>
    Private _message As String = ""
    ''' <summary>
    ''' True checks each comma-separated part on its own; False checks the whole field value as one
    ''' address.
    ''' </summary>
    Public _splitAddresses As Boolean = True

    Public Sub New(ByVal entity As DataNode, ByVal fieldName As String)
        MyBase.New(entity)
        Values = New ArrayList(1)
        Values.Add(fieldName)
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return _message
    End Function

    ''' <summary>
    ''' An empty field passes; otherwise the invalid entries are collected and listed in the
    ''' message.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal entity As DataNode, ByVal items As ItemCollection, _
                                        ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean
        Dim addresses As String
        Dim valid As Boolean = True
        addresses = entity.GetStringOrEmpty(Me.Values(0).ToString())
        If addresses <> "" Then
            Dim invalidAddresses As New List(Of String)
            Dim address As String
            Dim i As Integer
            If _splitAddresses Then
                For Each address In addresses.Split(",".ToCharArray())
                    If Not IsValidAddress(address.Trim()) Then
                        invalidAddresses.Add(address)
                    End If
                Next
            ElseIf Not IsValidAddress(addresses) Then
                invalidAddresses.Add(addresses)
            End If
            If invalidAddresses.Count = 1 Then
                valid = False
                _message = "'" & invalidAddresses(0) & "' is not a valid email address."
            ElseIf invalidAddresses.Count > 1 Then
                valid = False
                _message = "The following are not valid email addresses: '" & invalidAddresses(0) & "'"
                ' For invalid parts "a" and "b", the message ends "addresses: 'a','b'".
                For i = 1 To invalidAddresses.Count - 1
                    _message = _message & ",'" & invalidAddresses(i) & "'"
                Next
            End If
        End If
        ' An entry is added to items only on failure.
        If Not valid Then
            AddEntry(items)
        End If
        Return valid
    End Function

    Private Function IsValidAddress(ByVal address As String) As Boolean
        ' The pattern needs a local part of letters, digits, "_", "-" or "." before "@". After "@"
        ' comes either dot-ended labels or a bracket with three dotted numbers. The address ends
        ' in 2 to 4 letters or 1 to 3 digits, then an optional "]".
        Dim pattern As String = "^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$"
        Dim regex As New Regex(pattern)
        If regex.IsMatch(address) Then
            Return True
        End If
        Return False
    End Function

End Class
