Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

' Windows Forms under Mono is not safe for views made on several threads at once (its file
' dialogs share a table), so this assembly's test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The view's menus, marker table and entry box are Friend or Private, so they are reached by
''' name; their events are raised through the control's own On... methods.
''' </summary>
Public Class IXREMEXViewHandlerTests

    ' Markers 1 and 3 on points 2 and 8 of the rising trace (-60.5 dBm at 900 MHz, +1 dB each
    ' 20 MHz): marker 2 goes to the highest or lowest point strictly between them.
    <Theory>
    <InlineData(False, 1040.0)>
    <InlineData(True, 960.0)>
    Public Sub SearchBetweenMarkersMovesTheMarkerBetweenThem(valley As Boolean, freq As Double)
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        v.Markers(0).Point = 2
        v.Markers(2).Point = 8
        Dim item As New MenuItem() With {.Tag = "1;3"}
        If valley Then v.ValleyBetweenMarkerAMarkerB(item) Else v.PeakBetweenMarkerAMarkerB(item)
        Assert.Equal(freq, v.Markers(1).Freq, 6)
        Assert.Equal((freq - 900) / 20 - 60.5, v.Markers(1).Power, 6)
        Assert.True(v(2))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub NoteMenusHideShowAndDeleteTheSelectedNote()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        For i = 1 To 3
            CType(Member(v, "MenuNoteAdd"), MenuItem).PerformClick()
        Next
        Dim notes As IXREMEXView.Notation() = Member(v, "Annotations")
        notes(1).Text = "second"
        v.GetType().GetField("SelectedNote", Flags).SetValue(v, 1)
        CType(Member(v, "MenuNoteHide"), MenuItem).PerformClick()
        Assert.False(notes(1).Visible)
        Assert.True(notes(0).Visible)
        CType(Member(v, "MenuNoteShowAll"), MenuItem).PerformClick()
        Assert.True(notes(1).Visible)
        v.GetType().GetField("SelectedNote", Flags).SetValue(v, 0)
        CType(Member(v, "MenuNoteDelete"), MenuItem).PerformClick()
        Assert.Equal(2, v.NoteCount)
        Assert.Equal("second", notes(0).Text)
        IO.File.Delete(file)
    End Sub

    ' A second trace (-80 dBm up) is chosen from the tool bar's trace menu; the marker's trace from
    ' the other button's menu.
    <Fact>
    Public Sub TraceMenusSelectTheActiveTraceAndTheMarkersTrace()
        Dim file = Samples.WriteMS276xA(Samples.TempFile("ixremex"))
        Dim trace2 = "<Trace name=""Trace2""><Settings><Setting id=""TraceDisplayState"" value=""1""/></Settings><TraceData>"
        For k = 0 To 10
            trace2 &= "<Point id=""" & k & """ value=""" & (k - 80) & """ unit=""dBm""/>"
        Next
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("</Traces>", trace2 & "</TraceData></Trace></Traces>"))
        Dim v = Load(file)
        Dim bar = v.Controls.OfType(Of ToolBar)().Single()
        bar.Buttons(0).DropDownMenu.MenuItems(1).PerformClick()
        Assert.Equal("Trace 2", bar.Buttons(0).Text)
        Assert.True(bar.Buttons(0).DropDownMenu.MenuItems(1).Checked)
        Assert.Equal(2.0F, v.MyYPos)
        Assert.Equal(-80.0, v.TracePower(1)(0))
        bar.Buttons(1).DropDownMenu.MenuItems(0).MenuItems(1).PerformClick()
        Assert.Equal(1S, v.Markers(0).Trace)
        IO.File.Delete(file)
    End Sub

    ' Double-clicking a marker row raises RowEdit, which opens the entry box; Enter moves marker 1.
    <Fact>
    Public Sub DoubleClickedMarkerRowTakesATypedPosition()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        Using f As New Form()
            f.Controls.Add(v)
            f.Show()
            Dim table = Member(v, "markerTable")
            Raise(v, "DoubleClick", New MouseEventArgs(MouseButtons.Left, 2, table.X + 10, table.Y + 25, 0))
            Dim panel As Panel = Member(v, "PanelEntry")
            Assert.True(panel.Visible)
            Dim box As TextBox = Member(v, "txtMarkerEntry")
            box.Text = "1040"
            Raise(box, "KeyPress", New KeyPressEventArgs(ChrW(13)))
            Assert.Equal(1040.0, v.Markers(0).Freq, 6)
            Assert.Equal(-53.5, v.Markers(0).Power, 6)
            Assert.False(panel.Visible)
            ' Without snapping, the last frequency takes the last point's level.
            v.bSnaptoPoint = False
            Raise(v, "DoubleClick", New MouseEventArgs(MouseButtons.Left, 2, table.X + 10, table.Y + 25, 0))
            box.Text = "1100"
            Raise(box, "KeyPress", New KeyPressEventArgs(ChrW(13)))
            Assert.Equal(-50.5, v.Markers(0).Power, 6)
            ' A click on the lower part of a row (20 pixels each, under an 18-pixel header) picks that row.
            Dim lower As New MouseEventArgs(MouseButtons.Left, 1, table.X + 10, table.Y + 35, 0)
            table.HandleMouseDown(lower)
            table.HandleMouseUp(lower)
            Assert.Equal(0, CInt(table.ActiveMarker))
        End Using
        IO.File.Delete(file)
    End Sub

    ' A right-click on a marker row opens the mode menu; its choice goes to that row.
    <Fact>
    Public Sub RightClickedMarkerRowOffersItsMode()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        Using f As New Form()
            f.Controls.Add(v)
            f.Show()
            Dim table = Member(v, "markerTable")
            Raise(v, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, table.X + 10, table.Y + 25, 0))
            Dim menu As ContextMenuStrip = Member(v, "markerModeMenu")
            Assert.True(menu.Visible)
            ' Mono's PerformClick does not reach ItemClicked, so it is raised as a click does.
            GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(menu, {New ToolStripItemClickedEventArgs(menu.Items(1))})
            Assert.Equal(IXREMEX.MarkerMode.Delta, CType(table.GetMarkerMode(1), IXREMEX.MarkerMode))
        End Using
        IO.File.Delete(file)
    End Sub

    ' The smoothing box keeps 0 to 100 when it loses focus and re-centres the -1 to 1 stepper.
    <Fact>
    Public Sub SmoothingEntryIsKeptInRangeOnLeaving()
        Using setup As New PlotSetup()
            Dim box As TextBox = Member(setup, "txtSmoothing")
            box.Text = "150"
            Raise(box, "LostFocus", EventArgs.Empty)
            Assert.Equal("49", box.Text)
        End Using
    End Sub

End Class
