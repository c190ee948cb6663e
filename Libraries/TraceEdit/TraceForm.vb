''' <summary>
''' Shows the trace points of a measurement file for editing, inside the view that opens it
''' (Parent = the view, Dock = Fill). Points are taken from the XML TraceData elements (base64
''' float32 values, or child elements with a value attribute) or, in legacy key=value text,
''' from the rows after &lt;APP_DATA&gt;. Save writes them back and renews the file's checksum;
''' Close saves the edits to the opened file, hides the form and raises HideEvent, after which
''' the view reads the file again.
''' </summary>
Public Class TraceForm
    Inherits Form

    ''' <summary>
    ''' CloseEditor raises this after Hide, once any pending edits are saved.
    ''' </summary>
    Public Event HideEvent As EventHandler

    Private Shared ReadOnly inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' There is one PointRow per grid row, at the same index. A row whose LineIndex is 0 or more
    ''' writes back into lines; a row with Values Nothing writes its Element's value attribute; any
    ''' other row writes slot Index of a Values array that all rows of that trace share.
    ''' </summary>
    Private Class PointRow
        Public Element As XmlElement
        Public Values As Single()   ' base64 float trace, Nothing otherwise
        Public Index As Integer
        Public LineIndex As Integer = -1
        ''' <summary>
        ''' Prefix is the row text up to and including the first "="; Suffix runs from any "#" to
        ''' the end, including a CR, so saving replaces only the value.
        ''' </summary>
        Public Prefix As String
        Public Suffix As String
    End Class

    Private ReadOnly grid As New DataGridView()
    Private ReadOnly info As New Label()
    Private ReadOnly btnSave As New Button()
    Private ReadOnly btnClose As New Button()
    Private fileName As String
    Private units As Integer
    Private doc As XmlDocument
    Private lines As String()
    ''' <summary>
    ''' Kept index-aligned with grid.Rows through AddRow; the grid allows no adding or deleting of
    ''' rows, so the two stay aligned.
    ''' </summary>
    Private ReadOnly rows As New List(Of PointRow)
    Private modified As Boolean

    Public Sub New()
        ' Not top-level, so a view can host it as a child control.
        TopLevel = False
        FormBorderStyle = FormBorderStyle.None
        Text = "Trace Editor"
        Dim bar As New Panel With {.Dock = DockStyle.Top, .Height = 30}
        btnSave.Text = "Save"
        btnSave.SetBounds(4, 3, 75, 24)
        btnClose.Text = "Close"
        btnClose.SetBounds(84, 3, 75, 24)
        info.SetBounds(168, 7, 600, 20)
        info.AutoSize = True
        bar.Controls.AddRange(New Control() {btnSave, btnClose, info})
        grid.Dock = DockStyle.Fill
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.RowHeadersVisible = False
        grid.Columns.Add("Trace", "Trace")
        grid.Columns.Add("Point", "Point")
        grid.Columns.Add("Value", "Value")
        grid.Columns(0).ReadOnly = True
        grid.Columns(1).ReadOnly = True
        grid.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' The grid is added before the bar, so the filled grid takes only the space the docked bar
        ' leaves.
        Controls.Add(grid)
        Controls.Add(bar)
        AddHandler btnSave.Click, Sub() Save(fileName)
        AddHandler btnClose.Click, AddressOf CloseEditor
        AddHandler grid.CellValueChanged, Sub() modified = True
        AddHandler grid.CellValidating, AddressOf ValidateCell
    End Sub

    ''' <summary>Reads the trace points of file; units is the view's amplitude unit setting.</summary>
    Public Sub Open(ByVal file As String, ByVal units As Integer)
        fileName = file
        Me.units = units
        rows.Clear()
        grid.Rows.Clear()
        doc = Nothing
        lines = Nothing
        Dim text As String = IO.File.ReadAllText(file)
        If text.TrimStart().StartsWith("<") Then
            ReadXml(text)
        Else
            ReadLegacy(text)
        End If
        ' Cleared after loading, so only user edits mark the form modified.
        modified = False
        info.Text = Path.GetFileName(file) & "   " & rows.Count & " points   (units " & units & ")"
    End Sub

    Private Sub ReadXml(ByVal text As String)
        ' Whitespace is kept so that OuterXml writes back the original layout.
        doc = New XmlDocument With {.PreserveWhitespace = True}
        doc.LoadXml(text)
        For Each data As XmlElement In doc.GetElementsByTagName("TraceData")
            Dim owner As XmlElement = TryCast(data.ParentNode, XmlElement)
            ' Without a parent name attribute, the number is the count of rows so far plus 1;
            ' after 201 points the next trace is "Trace202".
            Dim trace As String = If(owner IsNot Nothing AndAlso owner.HasAttribute("name"), owner.GetAttribute("name"), "Trace" & (grid.Rows.Count + 1))
            Dim points As New List(Of XmlElement)
            For Each child As XmlNode In data.ChildNodes
                If TypeOf child Is XmlElement AndAlso CType(child, XmlElement).HasAttribute("value") Then points.Add(CType(child, XmlElement))
            Next
            ' Child elements with a value attribute take priority; the base64 text is decoded only
            ' when there are none.
            If points.Count > 0 Then
                For i As Integer = 0 To points.Count - 1
                    AddRow(trace, i, points(i).GetAttribute("value"), New PointRow With {.Element = points(i)})
                Next
            ElseIf data.InnerText.Trim() <> "" Then
                Dim bytes As Byte() = Convert.FromBase64String(data.InnerText.Trim())
                ' Reads bytes \ 4 floats in machine byte order and ignores leftover bytes; 10
                ' bytes give 2 values.
                Dim values(bytes.Length \ 4 - 1) As Single
                Buffer.BlockCopy(bytes, 0, values, 0, values.Length * 4)
                For i As Integer = 0 To values.Length - 1
                    AddRow(trace, i, values(i).ToString("R", inv), New PointRow With {.Element = data, .Values = values, .Index = i})
                Next
            End If
        Next
    End Sub

    Private Sub ReadLegacy(ByVal text As String)
        ' Splits on LF only, so each line keeps its CR, which Suffix carries back on save.
        lines = text.Split(ChrW(10))
        Dim inData As Boolean = False
        Dim n As Integer = 0
        For i As Integer = 0 To lines.Length - 1
            Dim line As String = lines(i).TrimEnd(ChrW(13))
            If inData Then
                If line.StartsWith("<") Then Exit For
                Dim body As String = line
                Dim hash As Integer = body.IndexOf("#"c)
                If hash >= 0 Then body = body.Substring(0, hash)
                Dim eq As Integer = body.IndexOf("="c)
                ' With no "=" on the line, eq is -1, the whole body is the value and Prefix is
                ' empty. "F=3 # x" gives Prefix "F=", value "3 " and Suffix "# x".
                Dim value As String = body.Substring(eq + 1)
                If value.Trim() <> "" Then
                    ' n counts only rows that have a value; blank and comment-only rows get no
                    ' grid row.
                    AddRow("Data", n, value, New PointRow With {.LineIndex = i, .Prefix = body.Substring(0, eq + 1), .Suffix = lines(i).Substring(body.Length)})
                    n += 1
                End If
            ElseIf line.Trim() = "<APP_DATA>" Then
                inData = True
            End If
        Next
    End Sub

    Private Sub AddRow(ByVal trace As String, ByVal index As Integer, ByVal value As String, ByVal row As PointRow)
        rows.Add(row)
        grid.Rows.Add(trace, index, value)
    End Sub

    Private Sub ValidateCell(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs)
        Dim r As PointRow = rows(e.RowIndex)
        ' Only the Value cells of XML rows must parse as numbers; legacy values are free text.
        If e.ColumnIndex <> 2 OrElse r.LineIndex >= 0 Then Return
        Dim d As Double
        If Not Double.TryParse(CStr(e.FormattedValue), NumberStyles.Float, inv, d) Then
            MessageBox.Show("Enter a number.", "Trace Editor")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>Writes the file with the edited points to file and renews its checksum.</summary>
    Public Sub Save(ByVal file As String)
        ' Commits a cell that is still being edited, so its value is saved.
        grid.EndEdit()
        Dim changedData As New List(Of PointRow)
        For i As Integer = 0 To rows.Count - 1
            Dim r As PointRow = rows(i)
            Dim value As String = CStr(grid.Rows(i).Cells(2).Value)
            If r.LineIndex >= 0 Then
                lines(r.LineIndex) = r.Prefix & value & r.Suffix
            ElseIf r.Values Is Nothing Then
                r.Element.SetAttribute("value", value)
            Else
                r.Values(r.Index) = Single.Parse(value, NumberStyles.Float, inv)
                ' Only the row at Index 0 is listed, so each trace's shared array is encoded once.
                If r.Index = 0 Then changedData.Add(r)
            End If
        Next
        For Each r As PointRow In changedData
            Dim bytes(r.Values.Length * 4 - 1) As Byte
            Buffer.BlockCopy(r.Values, 0, bytes, 0, bytes.Length)
            r.Element.InnerText = Convert.ToBase64String(bytes)
        Next
        ' Legacy lines are joined with LF again; their CRs are still inside the lines.
        Dim text As String = If(doc IsNot Nothing, doc.OuterXml, String.Join(ChrW(10), lines))
        IO.File.WriteAllText(file, text, New UTF8Encoding(False))
        ' The checksum is renewed only when the text already has one; ResetChecksum then writes
        ' the file a second time.
        If text.Contains("<Checksum") OrElse text.Contains("CHECKSUM=") Then Checksum.Tools.ResetChecksum(file, Checksum.ChecksumCalculator.PrivateKey)
        ' Saving to another path leaves modified set, so Close still saves to the opened file.
        If file = fileName Then modified = False
    End Sub

    Private Sub CloseEditor(ByVal sender As Object, ByVal e As EventArgs)
        If modified Then Save(fileName)
        Hide()
        RaiseEvent HideEvent(Me, EventArgs.Empty)
    End Sub

End Class
