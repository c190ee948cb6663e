' Shows a list of strings in a borderless drop-down at a screen point and reports which entry the
' user clicks. The list box is wrapped in a ToolStripControlHost, and that host is the single item
' added to a ToolStripDropDown. A click on a selected row raises ItemSelected with the row's index
' and text, then closes the drop-down. The DrawItem handler paints every row, so the list box's
' own colours show only in space where no row is drawn.
Imports System.Windows.Forms

Public Class CustomPopup
    Private ReadOnly _dropDown As ToolStripDropDown
    Private ReadOnly _listBox As ListBox
    Private ReadOnly _host As ToolStripControlHost

    Public Class ItemSelectedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Value As String
        Public Sub New(index As Integer, value As String)
            Me.Index = index
            Me.Value = value
        End Sub
    End Class

    Public Delegate Sub ItemSelectedEventHandler(sender As Object, e As ItemSelectedEventArgs)

    Public Event ItemSelected As ItemSelectedEventHandler
    Public Sub New(Optional items As List(Of String) = Nothing)
        ' OwnerDrawFixed hands all row painting to OnListBoxDrawItem, and every row gets the same
        ' 20-pixel height.
        _listBox = New ListBox() With {
            .BorderStyle = BorderStyle.None,
            .Dock = DockStyle.Fill,
            .DrawMode = DrawMode.OwnerDrawFixed,
            .BackColor = Color.Cyan,
            .ItemHeight = 20
        }
        AddHandler _listBox.Click, AddressOf OnListBoxClick
        AddHandler _listBox.DrawItem, AddressOf OnListBoxDrawItem

        ' AutoSize is off so that the size ShowAtPoint assigns is kept instead of being
        ' recalculated from the list box.
        _host = New ToolStripControlHost(_listBox) With {
            .Margin = Padding.Empty,
            .Padding = Padding.Empty,
            .AutoSize = False
        }

        _dropDown = New ToolStripDropDown() With {.Padding = Padding.Empty}
        _dropDown.Items.Add(_host)

        ' When items is Nothing, the popup starts empty until SetItems is called.
        If items IsNot Nothing Then _listBox.Items.AddRange(items.ToArray())
    End Sub

    Public Sub SetItems(items As List(Of String))
        ' Clearing first means the new list replaces the old one rather than being appended to it;
        ' items must not be Nothing.
        _listBox.Items.Clear()
        _listBox.Items.AddRange(items.ToArray())
    End Sub

    Public Sub ShowAtPoint(screenPt As Point, Optional width As Integer = 60)
        ' Height follows the list's preferred height but is capped at 200, so twelve 20-pixel rows
        ' wanting about 240 pixels get 200.
        _host.Size = New Size(width, Math.Min(200, _listBox.PreferredHeight))
        _dropDown.Show(screenPt)
    End Sub

    Public Sub Hide()
        _dropDown.Hide()
    End Sub

    Public Sub OnListBoxClick(sender As Object, e As EventArgs)
        If _listBox.SelectedItem IsNot Nothing Then
            RaiseEvent ItemSelected(Me, New ItemSelectedEventArgs(_listBox.SelectedIndex, _listBox.SelectedItem.ToString()))
            ' The event is raised before hiding, so handlers run while the drop-down is still
            ' open.
            _dropDown.Hide()
        End If
    End Sub

    Private Sub OnListBoxDrawItem(sender As Object, e As DrawItemEventArgs)
        ' DrawItem can arrive with index -1, for example when the list is empty, and there is no
        ' row to paint.
        If e.Index < 0 Then Exit Sub

        Dim g = e.Graphics
        Dim text = _listBox.Items(e.Index).ToString()

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            g.FillRectangle(Brushes.LightGray, e.Bounds)
        Else
            g.FillRectangle(Brushes.Cyan, e.Bounds)
        End If
        ' The dark grey outline is drawn after the fill on every row, so it stays visible over
        ' both background colours.
        g.DrawRectangle(Pens.DarkGray, e.Bounds)

        TextRenderer.DrawText(g, text, _listBox.Font, e.Bounds, Color.Black, TextFormatFlags.VerticalCenter)
    End Sub

    Public Sub SetSelectedItem(index As Integer)
        ' The argument is treated as one-based: 3 selects the third row (SelectedIndex 2), and 0
        ' or a negative value leaves the selection unchanged.
        If (index > 0) Then
            _listBox.SelectedIndex = index - 1
        End If
    End Sub
End Class
