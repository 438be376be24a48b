''' <summary>
''' Edits one record column through a single text box on a web form. RenderEditor and
''' OnDecorateControl both draw through SetDataInControlForSubClass and differ only in whether the
''' box is read-only. ApplyStyle adds a div holding the resolved value when IsEditable2 is set.
''' LoadPostedValue reads the posted text back under BuildControlId and stores a Decimal when the
''' text parses as one, otherwise the raw string.
''' </summary>
Friend NotInheritable Class EditableTextField
    Inherits EditField

    ''' <summary>
    ''' When False, the text box gets the ValueKey class with an "invisible" suffix and ApplyStyle
    ''' adds nothing.
    ''' </summary>
    Public IsEditable2 As Boolean = True
    Public Size As Integer
    Public Decimals As Integer
    Public Required As Boolean
    Public DefaultValue As String
    Private strOnKeyPress As String = ""
    ''' <summary>
    ''' Changed by SetZeroMask and SetHashMask; it starts as '0'.
    ''' </summary>
    Private chExtraSort As Char = "0"c

    Public Sub New(ByVal strColumnName As _
      String, ByVal strPropName As String, _
      ByVal eCurRow As DataNode, _
      ByVal blnAllowWrap As Boolean, _
      ByVal intMaxHeight As Integer, _
      ByVal context As SessionContext, _
      ByVal parentScreen As ScreenBase)

        MyBase.New(strColumnName, strPropName, _
                   eCurRow, blnAllowWrap, context, parentScreen)

        Me.Size = intMaxHeight
        Me.Decimals = 0
        Me.Required = False
        Me.DefaultValue = Nothing
    End Sub

    Public Sub New(ByVal strColumnName As String, _
     ByVal strPropName As String, _
     ByVal eCurRow As DataNode, _
     ByVal blnAllowWrap As Boolean, _
     ByVal intMaxHeight As Integer, _
     ByVal inWidth As Integer, _
     ByVal hasReadOnly As Boolean, _
     ByVal stPrefix As String, _
     ByVal context As SessionContext, _
     ByVal parentScreen As ScreenBase)

        MyBase.New(strColumnName, _
                   strPropName, _
                   eCurRow, _
                   blnAllowWrap, _
                   context, _
                   parentScreen)

        ' Size, Decimals, Required and DefaultValue take intMaxHeight, inWidth, hasReadOnly and
        ' stPrefix, in that order. The shorter constructor uses 0, False and Nothing for the last
        ' three instead.
        Me.Size = intMaxHeight
        Me.Decimals = inWidth
        Me.Required = hasReadOnly
        Me.DefaultValue = stPrefix
    End Sub

    Public Overrides Sub ApplyStyle(ByVal wcParent As System.Web.UI.WebControls.WebControl)
        If IsEditable2 Then
            Dim lChild As New System.Web.UI.WebControls.Literal
            ' The value is HTML-encoded before it goes into the markup, and the div width comes
            ' from GetWidth.
            lChild.Text = "<div class=" & EditField.NotAllowedValueKey & " style=""width: " & GetWidth().ToString & "; overflow: visible;"">" & System.Web.HttpUtility.HtmlEncode(Entity.ResolveName(MyBase.ColumnName)) & "</div>"
            wcParent.Controls.Add(lChild)
        End If
    End Sub

    Public Sub SetZeroMask()
        chExtraSort = "0"c
    End Sub

    Public Sub SetHashMask()
        chExtraSort = "#"c
    End Sub

    Protected Overrides Sub RenderEditor(ByVal wcParent As System.Web.UI.WebControls.WebControl)
        SetDataInControlForSubClass(wcParent, False)
    End Sub

    Private Sub SetDataInControlForSubClass(ByVal wcParent As System.Web.UI.WebControls.WebControl, ByVal blnReadOnly As Boolean)
        Dim txCur As New System.Web.UI.WebControls.TextBox
        Dim strVal As String = Entity.ResolveNameWithMode(MyBase.ColumnName, blnReadOnly).ToString

        txCur.Text = strVal
        ' The key-press attribute is added only after SetKeyPressScript has set a non-empty
        ' script.
        If strOnKeyPress <> "" Then
            txCur.Attributes.Add("OnKeyPress", strOnKeyPress)
        End If
        txCur.Width = GetWidth()
        ' MaxLength is fixed at 100 characters and does not follow Size.
        txCur.MaxLength = 100
        If IsEditable2 Then
            txCur.CssClass = EditField.ValueKey
        Else
            txCur.CssClass = EditField.ValueKey & "invisible"
        End If
        txCur.ReadOnly = blnReadOnly
        AssignControlId(txCur, MyBase.ColumnName)
        wcParent.Controls.Add(txCur)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal httpreq As System.Web.HttpRequest)
        Dim strData As String = httpreq(Me.BuildControlId())

        ' A field absent from the request (Nothing) leaves the entity untouched. A posted empty
        ' string clears the column to Nothing.
        If strData Is Nothing Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(strData) Then
            MyBase.Entity.SetItemValue(MyBase.ColumnName, Nothing)
        Else
            Dim dec As Decimal
            ' Example: "12.50" is stored as Decimal 12.50, while "abc" is stored as the string
            ' itself.
            If Decimal.TryParse(strData, dec) Then
                MyBase.Entity.SetItemValue(MyBase.ColumnName, dec)
            Else
                MyBase.Entity.SetItemValue(MyBase.ColumnName, strData)
            End If
        End If
    End Sub

    Protected Overrides Sub OnDecorateControl(ByVal wcParent As System.Web.UI.WebControls.WebControl)
        SetDataInControlForSubClass(wcParent, True)
    End Sub

    Public Sub SetKeyPressScript(ByVal OnKeyPress As String)
        strOnKeyPress = OnKeyPress
    End Sub

End Class
