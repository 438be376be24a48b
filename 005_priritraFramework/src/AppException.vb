' Wraps a failure together with the SessionContext it happened in, so the report can include user,
' application, version and screen details. It can also format the whole inner-exception chain.
' GetInnerDepth counts the links in the chain. FormatMessageChain and FormatStackTraceChain walk
' from this exception inward and label each link with a number counting down from that depth, so
' the innermost link is always labelled 1.
Imports System.Text

Friend Class AppException
  Inherits Exception

  Protected _errorTime As DateTime
  ''' <summary>
  ''' May be Nothing. In that case DescribeContext returns an empty string.
  ''' </summary>
  Protected _context As SessionContext


  Public Sub New(ByVal message As String, ByVal aPoint As SessionContext)
    MyBase.New(message)

    Me._context = aPoint

  End Sub

  Public Sub New(ByVal message As String, ByVal aPoint As SessionContext, ByVal inner As Exception)
    MyBase.New(message, inner)
    Me._context = aPoint
  End Sub

  Public Overrides ReadOnly Property Message() As String
    Get
      Dim mydefault As String = MyBase.Message
      Return mydefault
    End Get
  End Property

  ''' <summary>
  ''' Counts this exception plus every nested InnerException. For example, an exception with one
  ''' inner exception gives 2, and one with no inner exception gives 1.
  ''' </summary>
  Public Function GetInnerDepth() As Integer
    Dim ex As Exception = Me.InnerException
    Dim level As Integer = 1
    Do While Not ex Is Nothing
      level += 1
      ex = ex.InnerException
    Loop
    Return level
  End Function

  ''' <summary>
  ''' Builds "LABEL: value; " pairs and adds each section only when its part of the context is
  ''' present. The version is nested inside the application section, so it appears only if Policy is
  ''' set.
  ''' </summary>
  Public Function DescribeContext() As String
    If Me._context Is Nothing Then Return ""
    Dim sContext As StringBuilder = New StringBuilder
    With Me._context
      If Not (.Options Is Nothing) Then
        sContext.Append("USER: ")
        sContext.Append(.Options.GetSourceTag)
        sContext.Append("; ")
      End If
      If Not (.Policy Is Nothing) Then
        sContext.Append("APPLICATION: ")
        sContext.Append(.Policy.GetSourceTag)
        sContext.Append("; ")
        If Not .Policy._appVersion Is Nothing Then
          sContext.Append("VERSION: ")
          sContext.Append(.Policy._appVersion.version())
          sContext.Append("; ")
        End If
      End If
      If Not (.GetTemplate() Is Nothing) Then
        sContext.Append("CURRENT SCREEN: ")
        sContext.Append(.GetTemplate().GetType.ToString)
        sContext.Append("; ")
        ' Only an EditScreen adds its record XML. Other screen types report just their type name.
        If TypeOf .GetTemplate() Is EditScreen Then
          Dim oBpm As EditScreen = CType(.GetTemplate(), EditScreen)
          sContext.Append("SCREEN DATA: ")
          sContext.Append(oBpm.GetRecordXml())
          sContext.Append("; ")
        End If
      End If
    End With
    Return sContext.ToString
  End Function

  Public Function FormatMessageChain() As String
    Dim e As Exception = Me
    ' Labels count down as the loop moves inward. With two inner exceptions the output is "{3}
    ' outer {2} middle {1} inner ".
    Dim i As Integer = GetInnerDepth()
    Dim s As StringBuilder = New StringBuilder
    Do While Not e Is Nothing
      s.Append("{")
      s.Append(i)
      s.Append("} ")
      s.Append(e.Message)
      s.Append(" ")
      i -= 1
      e = e.InnerException
    Loop
    Return s.ToString
  End Function

  Public Function FormatStackTraceChain() As String
    Dim ex As Exception = Me
    Dim i As Integer = GetInnerDepth()
    Dim s As StringBuilder = New StringBuilder
    Do While Not ex Is Nothing
      s.Append("{")
      s.Append(i)
      s.Append("} ")
      s.Append(ex.StackTrace)
      s.Append(" ")
      i -= 1
      ex = ex.InnerException
    Loop
    Return s.ToString
  End Function

End Class
