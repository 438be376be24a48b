' Stand-in for ComponentOne C1Report (assembly C1.C1Report), the commercial report renderer the
' framework's reports are built on; it cannot be had here. Only the members the framework calls.
' It is no renderer: it lays out no pages. It picks the named <Report> from the definition XML, walks
' the recordset through IC1ReportRecordset and writes each section's fields per record (the field's
' text, or the value of a bound field; subreports through their own recordset and filter) to the
' stream, as simple HTML for HTML and as plain text for every other format.

Namespace C1.C1Report

    ''' <summary>
    ''' Only four export formats are declared here, and the library's FileFormatEnum has more. The
    ''' stub makes no PDF, RTF or Excel file: each of those formats is written as plain text by
    ''' RenderToStream.
    ''' </summary>
    Public Enum FileFormatEnum
        PDF
        RTF
        HTML
        Excel
    End Enum

    ''' <summary>The recordset a report walks (the 13 methods of C1's interface).</summary>
    Public Interface IC1ReportRecordset
        Function GetFieldNames() As String()
        Function GetFieldTypes() As Type()
        Function GetFieldValue(ByVal index As Integer) As Object
        Function BOF() As Boolean
        Function EOF() As Boolean
        Sub MoveFirst()
        Sub MoveLast()
        Sub MoveNext()
        Sub MovePrevious()
        Function GetBookmark() As Integer
        Sub SetBookmark(ByVal bookmark As Integer)
        Sub ApplyFilter(ByVal filter As String)
        Sub ApplySort(ByVal sort As String)
    End Interface

    Public Class Layout
        Public PaperSize As System.Drawing.Printing.PaperKind
        Public CustomHeight As Double
        Public CustomWidth As Double
    End Class

    Public Class DataSource
        ''' <summary>An IC1ReportRecordset.</summary>
        Public Recordset As Object
    End Class

    Public Class Field
        Public Name As String
        Public Text As String
        Public LinkTarget As String
        Friend Section As Integer
        Friend Left As Integer
        Friend Top As Integer
        Friend Height As Integer
        Friend Calculated As Boolean
        Friend Format As String
        Friend SubreportName As String
        Private _subreport As C1Report

        Public ReadOnly Property Subreport() As C1Report
            Get
                Return _subreport
            End Get
        End Property

        Friend Sub SetSubreport(ByVal report As C1Report)
            _subreport = report
        End Sub
    End Class

    Public Class FieldCollection
        Implements IEnumerable

        Private ReadOnly _fields As New List(Of Field)

        Default Public ReadOnly Property Item(ByVal name As String) As Field
            Get
                For Each f As Field In _fields
                    If String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) Then
                        Return f
                    End If
                Next
                Throw New ArgumentException("Field not found: " & name)
            End Get
        End Property

        Public Function Contains(ByVal name As String) As Boolean
            For Each f As Field In _fields
                If String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Sub Add(ByVal f As Field)
            _fields.Add(f)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _fields.GetEnumerator()
        End Function
    End Class

    Public Class C1Report

        Private ReadOnly _fields As New FieldCollection
        Private ReadOnly _dataSource As New DataSource
        Private ReadOnly _layout As New Layout
        Private _name As String = ""
        Private ReadOnly _groups As New List(Of String)
        Private ReadOnly _hiddenSections As New List(Of Integer)

        Public ReadOnly Property Fields() As FieldCollection
            Get
                Return _fields
            End Get
        End Property

        Public ReadOnly Property DataSource() As DataSource
            Get
                Return _dataSource
            End Get
        End Property

        Public ReadOnly Property Layout() As Layout
            Get
                Return _layout
            End Get
        End Property

        ''' <summary>
        ''' Loads the &lt;Report&gt; whose &lt;Name&gt; is reportName; subreports are the other
        ''' reports of the same document that a field names in &lt;Subreport&gt;.
        ''' </summary>
        Public Sub Load(ByVal doc As XmlDocument, ByVal reportName As String)
            Dim report As XmlNode = Nothing
            For Each node As XmlNode In doc.GetElementsByTagName("Report")
                If node.SelectSingleNode("Name") IsNot Nothing AndAlso node.SelectSingleNode("Name").InnerText = reportName Then
                    report = node
                    Exit For
                End If
            Next
            If report Is Nothing Then
                Throw New ArgumentException("Report not found in the definition: " & reportName)
            End If
            _name = reportName

            Dim paper As XmlNode = report.SelectSingleNode("Layout/PaperSize")
            If paper IsNot Nothing Then
                _layout.PaperSize = CType(CInt(paper.InnerText), System.Drawing.Printing.PaperKind)
            End If
            For Each g As XmlNode In report.SelectNodes("Groups/Group")
                _groups.Add(ChildText(g, "GroupBy"))
            Next
            For Each s As XmlNode In report.SelectNodes("Sections/Section")
                If ChildText(s, "Visible") = "0" Then
                    _hiddenSections.Add(CInt(ChildText(s, "Type")))
                End If
            Next
            For Each fn As XmlNode In report.SelectNodes("Fields/Field")
                Dim f As New Field
                f.Name = ChildText(fn, "Name")
                f.Text = ChildText(fn, "Text")
                f.Section = CInt(Val(ChildText(fn, "Section")))
                f.Left = CInt(Val(ChildText(fn, "Left")))
                f.Top = CInt(Val(ChildText(fn, "Top")))
                f.Height = CInt(Val(ChildText(fn, "Height")))
                f.Calculated = ChildText(fn, "Calculated") = "-1"
                f.Format = ChildText(fn, "Format")
                f.SubreportName = ChildText(fn, "Subreport")
                If f.SubreportName <> "" Then
                    Dim subreport As New C1Report
                    subreport.Load(doc, f.SubreportName)
                    f.SetSubreport(subreport)
                End If
                _fields.Add(f)
            Next
        End Sub

        Private Shared Function ChildText(ByVal node As XmlNode, ByVal name As String) As String
            Dim child As XmlNode = node.SelectSingleNode(name)
            If child Is Nothing Then
                Return ""
            End If
            Return child.InnerText
        End Function

        ''' <summary>Writes the report to the stream: HTML for HTML, plain text otherwise.</summary>
        Public Sub RenderToStream(ByVal stream As Stream, ByVal format As FileFormatEnum)
            Dim html As Boolean = (format = FileFormatEnum.HTML)
            Dim writer As New StreamWriter(stream, New UTF8Encoding(False), 4096, True)
            If html Then
                writer.WriteLine("<html><head><title>" & Encode(_name) & "</title></head><body>")
            End If
            WriteReport(writer, html)
            If html Then
                writer.WriteLine("</body></html>")
            End If
            writer.Flush()
        End Sub

        ''' <summary>
        ''' Header and page header once, then per record the group headers whose value changes,
        ''' the detail and the group footers that end there, then footer and page footer.
        ''' </summary>
        Private Sub WriteReport(ByVal writer As TextWriter, ByVal html As Boolean)
            Dim rows As List(Of Dictionary(Of String, Object)) = ReadRows()
            Dim first As Dictionary(Of String, Object) = Nothing
            If rows.Count > 0 Then first = rows(0)

            WriteSection(writer, html, 1, first, rows)
            ' The page header (type 3) and page footer (type 4) are written once for the whole
            ' report. C1Report repeats them on every page it lays out, but this stub lays out no
            ' pages.
            WriteSection(writer, html, 3, first, rows)
            Dim groupStart(_groups.Count) As Integer
            For i As Integer = 0 To rows.Count - 1
                For k As Integer = 0 To _groups.Count - 1
                    If i = 0 OrElse GroupChanges(rows(i - 1), rows(i), k) Then
                        groupStart(k) = i
                        WriteSection(writer, html, 5 + 2 * k, rows(i), rows.GetRange(i, GroupEnd(rows, i, k) - i + 1))
                    End If
                Next
                WriteSection(writer, html, 0, rows(i), rows.GetRange(i, 1))
                For k As Integer = _groups.Count - 1 To 0 Step -1
                    If i = rows.Count - 1 OrElse GroupChanges(rows(i), rows(i + 1), k) Then
                        WriteSection(writer, html, 6 + 2 * k, rows(i), rows.GetRange(groupStart(k), i - groupStart(k) + 1))
                    End If
                Next
            Next
            Dim last As Dictionary(Of String, Object) = Nothing
            If rows.Count > 0 Then last = rows(rows.Count - 1)
            WriteSection(writer, html, 2, last, rows)
            WriteSection(writer, html, 4, last, rows)
        End Sub

        ''' <summary>A group (level k) changes when its value or that of an outer group does.</summary>
        Private Function GroupChanges(ByVal a As Dictionary(Of String, Object), ByVal b As Dictionary(Of String, Object), ByVal k As Integer) As Boolean
            For level As Integer = 0 To k
                If ValueText(Evaluate(_groups(level), a, Nothing)) <> ValueText(Evaluate(_groups(level), b, Nothing)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function GroupEnd(ByVal rows As List(Of Dictionary(Of String, Object)), ByVal i As Integer, ByVal k As Integer) As Integer
            Dim j As Integer = i
            While j < rows.Count - 1 AndAlso Not GroupChanges(rows(j), rows(j + 1), k)
                j += 1
            End While
            Return j
        End Function

        Private Function ReadRows() As List(Of Dictionary(Of String, Object))
            Dim rows As New List(Of Dictionary(Of String, Object))
            Dim rs As IC1ReportRecordset = TryCast(_dataSource.Recordset, IC1ReportRecordset)
            If rs Is Nothing Then
                Return rows
            End If
            Dim names As String() = rs.GetFieldNames()
            rs.MoveFirst()
            While Not rs.EOF()
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For j As Integer = 0 To names.Length - 1
                    row(names(j)) = rs.GetFieldValue(j)
                Next
                rows.Add(row)
                rs.MoveNext()
            End While
            Return rows
        End Function

        ''' <summary>One line (plain text) or one paragraph (HTML) per section and record, fields in reading order (InReadingOrder).</summary>
        Private Sub WriteSection(ByVal writer As TextWriter, ByVal html As Boolean, ByVal sectionType As Integer, ByVal row As Dictionary(Of String, Object), ByVal scope As List(Of Dictionary(Of String, Object)))
            If _hiddenSections.Contains(sectionType) Then
                Return
            End If
            Dim parts As New List(Of String)
            Dim subreports As New List(Of Field)
            For Each f As Field In InReadingOrder(sectionType)
                If f.Subreport IsNot Nothing Then
                    subreports.Add(f)
                    Continue For
                End If
                Dim value As Object = f.Text
                If f.Calculated Then
                    value = Evaluate(f.Text, row, scope)
                End If
                Dim text As String = FormatValue(value, f.Format)
                If text = "" Then Continue For
                If html Then
                    If Not String.IsNullOrEmpty(f.LinkTarget) Then
                        parts.Add("<a href=""" & Encode(f.LinkTarget) & """>" & Encode(text) & "</a>")
                    Else
                        parts.Add("<span>" & Encode(text) & "</span>")
                    End If
                Else
                    parts.Add(text)
                End If
            Next
            If parts.Count > 0 Then
                If html Then
                    writer.WriteLine("<p>" & String.Join(" ", parts.ToArray()) & "</p>")
                Else
                    writer.WriteLine(String.Join(vbTab, parts.ToArray()))
                End If
            End If
            ' A subreport gets the filter its field computes from the current record.
            For Each f As Field In subreports
                Dim rs As IC1ReportRecordset = TryCast(f.Subreport.DataSource.Recordset, IC1ReportRecordset)
                If rs Is Nothing Then Continue For
                rs.ApplyFilter(ValueText(Evaluate(f.Text, row, scope)))
                If html Then writer.WriteLine("<div>")
                f.Subreport.WriteReport(writer, html)
                If html Then writer.WriteLine("</div>")
            Next
        End Sub

        ''' <summary>
        ''' The section's fields as lines are read: a field whose top lies within the height of the first
        ''' field of the current line joins that line; each line from left to right.
        ''' </summary>
        Private Function InReadingOrder(ByVal sectionType As Integer) As List(Of Field)
            Dim ordered As New List(Of Field)
            Dim line As New List(Of Field)
            For Each f As Field In _fields.Cast(Of Field)().Where(Function(x) x.Section = sectionType).OrderBy(Function(x) x.Top)
                If line.Count > 0 AndAlso f.Top >= line(0).Top + Math.Max(line(0).Height, 1) Then
                    ordered.AddRange(line.OrderBy(Function(x) x.Left))
                    line.Clear()
                End If
                line.Add(f)
            Next
            ordered.AddRange(line.OrderBy(Function(x) x.Left))
            Return ordered
        End Function

        ''' <summary>
        ''' Evaluates a field expression: operands joined by &amp; or +, each a "literal", a column
        ''' ([Name] or Name), Now, Report.ReportName, [Page]/[Pages], Count(*) or Sum(column) over the
        ''' records of the section. Anything else stays as written.
        ''' </summary>
        Private Function Evaluate(ByVal expression As String, ByVal row As Dictionary(Of String, Object), ByVal scope As List(Of Dictionary(Of String, Object))) As Object
            ' Only the operand forms listed in the summary are understood. C1Report evaluates
            ' calculated fields as VBScript expressions, so other functions, arithmetic and
            ' comparisons come back here as their own text instead of a computed value.
            Dim expr As String = expression.Trim()
            If expr.StartsWith("=") Then expr = expr.Substring(1).Trim()
            Dim operands As List(Of String) = SplitOperands(expr)
            If operands.Count = 1 Then
                Return EvaluateOperand(operands(0), row, scope)
            End If
            Dim sb As New StringBuilder
            For Each operand As String In operands
                sb.Append(ValueText(EvaluateOperand(operand, row, scope)))
            Next
            Return sb.ToString()
        End Function

        Private Shared Function SplitOperands(ByVal expr As String) As List(Of String)
            Dim operands As New List(Of String)
            Dim current As New StringBuilder
            Dim inString As Boolean = False
            Dim depth As Integer = 0
            For Each ch As Char In expr
                If ch = """"c Then
                    inString = Not inString
                ElseIf Not inString AndAlso (ch = "["c OrElse ch = "("c) Then
                    depth += 1
                ElseIf Not inString AndAlso (ch = "]"c OrElse ch = ")"c) Then
                    depth -= 1
                ElseIf Not inString AndAlso depth = 0 AndAlso (ch = "&"c OrElse ch = "+"c) Then
                    operands.Add(current.ToString().Trim())
                    current.Length = 0
                    Continue For
                End If
                current.Append(ch)
            Next
            operands.Add(current.ToString().Trim())
            Return operands
        End Function

        Private Function EvaluateOperand(ByVal operand As String, ByVal row As Dictionary(Of String, Object), ByVal scope As List(Of Dictionary(Of String, Object))) As Object
            If operand.Length >= 2 AndAlso operand.StartsWith("""") AndAlso operand.EndsWith("""") Then
                Return operand.Substring(1, operand.Length - 2).Replace("""""", """")
            End If
            Dim name As String = operand
            If name.StartsWith("[") AndAlso name.EndsWith("]") Then
                name = name.Substring(1, name.Length - 2)
            End If
            If row IsNot Nothing AndAlso row.ContainsKey(name) Then
                Return row(name)
            End If
            Select Case name.ToLowerInvariant()
                Case "now"
                    Return DateTime.Now
                Case "report.reportname"
                    Return _name
                ' [Page] and [Pages] always give 1 because nothing is paginated. C1Report gives
                ' the current page number and the total page count.
                Case "page", "pages"
                    Return 1
                Case "count(*)"
                    If scope Is Nothing Then Return 0
                    Return scope.Count
            End Select
            If name.ToLowerInvariant().StartsWith("sum(") AndAlso name.EndsWith(")") Then
                Dim column As String = name.Substring(4, name.Length - 5).Trim("["c, "]"c, " "c)
                Dim total As Double = 0
                If scope IsNot Nothing Then
                    For Each r As Dictionary(Of String, Object) In scope
                        If r.ContainsKey(column) AndAlso IsNumeric(r(column)) Then total += CDbl(r(column))
                    Next
                End If
                Return total
            End If
            Return operand
        End Function

        Private Shared Function FormatValue(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return ""
            End If
            If format = "Short Date" OrElse format = "Long Date" Then
                Dim d As DateTime
                If TypeOf value Is DateTime Then
                    d = CDate(value)
                ElseIf Not DateTime.TryParse(value.ToString(), d) Then
                    Return value.ToString()
                End If
                If format = "Short Date" Then Return d.ToShortDateString()
                Return d.ToLongDateString()
            End If
            If format <> "" AndAlso TypeOf value Is IFormattable AndAlso Not TypeOf value Is DateTime Then
                Return CType(value, IFormattable).ToString(format, Nothing)
            End If
            If format <> "" AndAlso TypeOf value Is String AndAlso IsNumeric(value) Then
                Return CDbl(value).ToString(format)
            End If
            Return value.ToString()
        End Function

        Private Shared Function ValueText(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return ""
            End If
            Return value.ToString()
        End Function

        Private Shared Function Encode(ByVal text As String) As String
            Return System.Net.WebUtility.HtmlEncode(text)
        End Function

    End Class

End Namespace
