' Supplies a lookup column for the process status of wf_process records that turns stored
' one-letter codes into display labels.
Imports System.ServiceModel
Imports System.Web.UI

Friend NotInheritable Class ProcessStatusColumn
  Inherits CachedLookup

  Public Sub New()
    MyBase.New(DataNode.QualifyWithHash("wf_process", "process_status"), False)
  End Sub

  Protected Overrides Function ResolveValue(ByVal p_value As Object, ByVal p_bo As DataNode) As String
    Dim l_value As String

    ' Nothing or any non-string value, and any code other than N, P or C, resolves to "Unknown";
    ' "C", for example, gives "Complete".
    If TypeOf p_value Is String Then

      Dim l_string_value As String = p_value.ToString
      Select Case l_string_value
        Case "N"
          l_value = "New"
        Case "P"
          l_value = "Processing"
        Case "C"
          l_value = "Complete"
        Case Else
          l_value = "Unknown"
      End Select

    Else
      l_value = "Unknown"
    End If

    Return l_value

  End Function

End Class
