' Keeps the view's six traces in a rotating set of arrays: the active trace lives in MyY and MyX,
' the others in MyY1 to MyY5 and MyX1 to MyX5, and MyYPos records which trace number currently
' occupies MyY. Trace menu clicks call SetToActiveTrace, which swaps trace 1 back into MyY and
' then swaps the chosen trace in. TracePower, TraceFreq and GetColor map a trace index or slot
' back through MyYPos, so callers see traces by number whatever the swap state. Other handlers
' move markers to the extremes of the active trace, edit titles and names, read display colors
' from the current user's registry key, and forward preset and limit-line menu clicks.
Imports Microsoft.Win32
Imports TraceEdit
Imports PrireVel.IXREMEX

Partial Public Class IXREMEXView
   Inherits System.Windows.Forms.UserControl


   ''' <summary>
   ''' Makes the clicked trace the one held in MyY, then rebuilds the display around it.
   ''' </summary>
   Public Sub SelectTrace(sender As Object, e As System.EventArgs) Handles TraceItem1.Click, TraceItem2.Click, TraceItem3.Click, TraceItem4.Click, TraceItem5.Click, TraceItem6.Click
      Dim menuitem As MenuItem = sender
      ' The menu text itself picks the trace: SetToActiveTrace compares it against "Trace 1" to
      ' "Trace 6", so item texts must match those strings exactly.
      SetToActiveTrace(menuitem.Text)
      refButton.Text = ActiveTrace
      ' These items sit directly on a ContextMenu, so Parent is cast to that type; the marker menu
      ' below nests one level deeper and casts to MenuItem instead.
      Dim menu As ContextMenu = menuitem.Parent

      Dim i As Short
      ' Checks only the item whose text equals ActiveTrace, so exactly one trace shows as checked
      ' when the texts are distinct.
      For i = 0 To menu.MenuItems.Count - 1
         If ActiveTrace = menu.MenuItems(i).Text Then
            menu.MenuItems(i).Checked = True
         Else
            menu.MenuItems(i).Checked = False
         End If
      Next
      ' ResetMarkerAmpl and SetUpControl run with delta mode forced off, and the caller's delta
      ' state is restored afterwards.
      Dim saveDelta = bDeltaActive
      bDeltaActive = False
      ResetMarkerAmpl()
      SetUpControl()
      bDeltaActive = saveDelta
   End Sub
   ''' <summary>
   ''' Assigns the active marker to a trace picked from the marker trace submenu; with no active
   ''' marker (ActiveMarker below zero) the click is ignored.
   ''' </summary>
   Public Sub SelectMkrTrace(sender As Object, e As System.EventArgs) Handles MkrItem1.Click, MkrItem2.Click, MkrItem3.Click, MkrItem4.Click, MkrItem5.Click, MkrItem6.Click
      Dim menuitem As MenuItem = sender
      Dim tr As Short
      tr = 0
      If ActiveMarker >= 0 Then
         ' The trace index comes from digits in the item text: text containing "2" gives 1, text
         ' containing "3" gives 2, anything else stays 0. For example "Trace 3" gives 2.
         If menuitem.Text.Contains("2") Then tr = 1
         If menuitem.Text.Contains("3") Then tr = 2
         ' Marker trace items live in a submenu, so their parent is a MenuItem rather than the
         ' ContextMenu.
         Dim menu As MenuItem = menuitem.Parent
         If bDeltaActive = False Then
            Markers(ActiveMarker).Trace = tr
         Else
            Markers(ActiveMarker).Trace = tr
         End If
         Dim i As Short
         ' All siblings are unchecked first and then only the clicked item is checked.
         For i = 0 To menu.MenuItems.Count - 1
            menu.MenuItems(i).Checked = False
         Next
         menuitem.Checked = True
         ResetMarkerAmpl()
         SetUpControl()
      End If
   End Sub
   ''' <summary>
   ''' Only the traces the file holds can be chosen from the trace menus.
   ''' </summary>
   Private Sub TraceMenu_Popup(sender As Object, e As System.EventArgs) Handles TraceMenu.Popup, MkrTraceMenu.Popup
      Dim i As Short
      For i = 0 To 5
         ' TracePower(i) finds trace i+1 wherever the swaps have put it, so a disabled item means
         ' that trace's array is Nothing. The marker submenu, at index 0 of MkrTraceMenu, mirrors
         ' the same enabled state. Both menus must have at least six items.
         TraceMenu.MenuItems(i).Enabled = TracePower(i) IsNot Nothing
         MkrTraceMenu.MenuItems(0).MenuItems(i).Enabled = TraceMenu.MenuItems(i).Enabled
      Next
   End Sub
   ''' <summary>
   ''' Swapping takes two steps so every selection starts from the same base state, with trace 1 in
   ''' MyY and MyYPos at 1.
   ''' </summary>
   Public Sub SetToActiveTrace(ByVal trace As String)
      ActiveTrace = trace

      'Determine if trace display matches trace choice.  If not the need to swap
      If MyYPos = 2 Then
         ' First step: swap whatever trace sits in MyY back to its own slot. SwapY with pos 1
         ' resets MyYPos, so the second step always starts from trace 1 in MyY.
         SwapY(MyY, MyY1, 1)
         SwapX(MyX, MyX1)
      ElseIf MyYPos = 3 Then
         SwapY(MyY, MyY2, 1)
         SwapX(MyX, MyX2)
      ElseIf MyYPos = 4 Then
         SwapY(MyY, MyY3, 1)
         SwapX(MyX, MyX3)
      ElseIf MyYPos = 5 Then
         SwapY(MyY, MyY4, 1)
         SwapX(MyX, MyX4)
      ElseIf MyYPos = 6 Then
         SwapY(MyY, MyY5, 1)
         SwapX(MyX, MyX5)
      End If

      ' Second step: swap the chosen trace into MyY and record its number in MyYPos. Example: with
      ' MyYPos 3, choosing "Trace 5" swaps MyY with MyY2 (MyYPos 1), then MyY with MyY4 (MyYPos
      ' 5). Choosing "Trace 1" stops after the first step.
      If ActiveTrace <> "Trace 1" Then
         If ActiveTrace = "Trace 2" Then
            SwapY(MyY, MyY1, 2)
            SwapX(MyX, MyX1)
         ElseIf ActiveTrace = "Trace 3" Then
            SwapY(MyY, MyY2, 3)
            SwapX(MyX, MyX2)
         ElseIf ActiveTrace = "Trace 4" Then
            SwapY(MyY, MyY3, 4)
            SwapX(MyX, MyX3)
         ElseIf ActiveTrace = "Trace 5" Then
            SwapY(MyY, MyY4, 5)
            SwapX(MyX, MyX4)
         ElseIf ActiveTrace = "Trace 6" Then
            SwapY(MyY, MyY5, 6)
            SwapX(MyX, MyX5)
         End If
      End If
   End Sub
   ''' <summary>
   ''' Returns the power array of trace number trace+1, whatever slot it currently occupies. When
   ''' MyYPos is k above 1, trace k is in MyY and trace 1 is in slot k, so index 0 reads from that
   ''' slot. The array itself is returned, not a copy.
   ''' </summary>
   Public Overloads Function TracePower(ByVal trace As Short) As Double()
      TracePower = MyY
      ' Example: with MyYPos 4, index 0 returns MyY3, which holds trace 1; index 3 returns MyY,
      ' which holds trace 4; and index 1 returns MyY1 unchanged.
      If trace = 0 Then
         If MyYPos = 1 Then TracePower = MyY
         If MyYPos = 2 Then TracePower = MyY1
         If MyYPos = 3 Then TracePower = MyY2
         If MyYPos = 4 Then TracePower = MyY3
         If MyYPos = 5 Then TracePower = MyY4
         If MyYPos = 6 Then TracePower = MyY5
      ElseIf trace = 1 Then
         If MyYPos = 1 Then TracePower = MyY1
         If MyYPos = 2 Then TracePower = MyY
         If MyYPos = 3 Then TracePower = MyY1
         If MyYPos = 4 Then TracePower = MyY1
         If MyYPos = 5 Then TracePower = MyY1
         If MyYPos = 6 Then TracePower = MyY1
      ElseIf trace = 2 Then
         If MyYPos = 1 Then TracePower = MyY2
         If MyYPos = 2 Then TracePower = MyY2
         If MyYPos = 3 Then TracePower = MyY
         If MyYPos = 4 Then TracePower = MyY2
         If MyYPos = 5 Then TracePower = MyY2
         If MyYPos = 6 Then TracePower = MyY2
      ElseIf trace = 3 Then
         If MyYPos = 1 Then TracePower = MyY3
         If MyYPos = 2 Then TracePower = MyY3
         If MyYPos = 3 Then TracePower = MyY3
         If MyYPos = 4 Then TracePower = MyY
         If MyYPos = 5 Then TracePower = MyY3
         If MyYPos = 6 Then TracePower = MyY3
      ElseIf trace = 4 Then
         If MyYPos = 1 Then TracePower = MyY4
         If MyYPos = 2 Then TracePower = MyY4
         If MyYPos = 3 Then TracePower = MyY4
         If MyYPos = 4 Then TracePower = MyY4
         If MyYPos = 5 Then TracePower = MyY
         If MyYPos = 6 Then TracePower = MyY4
      ElseIf trace = 5 Then
         If MyYPos = 1 Then TracePower = MyY5
         If MyYPos = 2 Then TracePower = MyY5
         If MyYPos = 3 Then TracePower = MyY5
         If MyYPos = 4 Then TracePower = MyY5
         If MyYPos = 5 Then TracePower = MyY5
         If MyYPos = 6 Then TracePower = MyY
      Else
         ' Any index outside 0 to 5 falls back to the active trace in MyY.
         TracePower = MyY
      End If
   End Function
   ''' <summary>
   ''' Same slot mapping as TracePower, applied to the frequency arrays; the two must stay in step,
   ''' because SetToActiveTrace always swaps X and Y together.
   ''' </summary>
   Public Overloads Function TraceFreq(ByVal trace As Short) As Double()
      TraceFreq = MyX
      If trace = 0 Then
         If MyYPos = 1 Then TraceFreq = MyX
         If MyYPos = 2 Then TraceFreq = MyX1
         If MyYPos = 3 Then TraceFreq = MyX2
         If MyYPos = 4 Then TraceFreq = MyX3
         If MyYPos = 5 Then TraceFreq = MyX4
         If MyYPos = 6 Then TraceFreq = MyX5
      ElseIf trace = 1 Then
         If MyYPos = 1 Then TraceFreq = MyX1
         If MyYPos = 2 Then TraceFreq = MyX
         If MyYPos = 3 Then TraceFreq = MyX1
         If MyYPos = 4 Then TraceFreq = MyX1
         If MyYPos = 5 Then TraceFreq = MyX1
         If MyYPos = 6 Then TraceFreq = MyX1
      ElseIf trace = 2 Then
         If MyYPos = 1 Then TraceFreq = MyX2
         If MyYPos = 2 Then TraceFreq = MyX2
         If MyYPos = 3 Then TraceFreq = MyX
         If MyYPos = 4 Then TraceFreq = MyX2
         If MyYPos = 5 Then TraceFreq = MyX2
         If MyYPos = 6 Then TraceFreq = MyX2
      ElseIf trace = 3 Then
         If MyYPos = 1 Then TraceFreq = MyX3
         If MyYPos = 2 Then TraceFreq = MyX3
         If MyYPos = 3 Then TraceFreq = MyX3
         If MyYPos = 4 Then TraceFreq = MyX
         If MyYPos = 5 Then TraceFreq = MyX3
         If MyYPos = 6 Then TraceFreq = MyX3
      ElseIf trace = 4 Then
         If MyYPos = 1 Then TraceFreq = MyX4
         If MyYPos = 2 Then TraceFreq = MyX4
         If MyYPos = 3 Then TraceFreq = MyX4
         If MyYPos = 4 Then TraceFreq = MyX4
         If MyYPos = 5 Then TraceFreq = MyX
         If MyYPos = 6 Then TraceFreq = MyX4
      ElseIf trace = 5 Then
         If MyYPos = 1 Then TraceFreq = MyX5
         If MyYPos = 2 Then TraceFreq = MyX5
         If MyYPos = 3 Then TraceFreq = MyX5
         If MyYPos = 4 Then TraceFreq = MyX5
         If MyYPos = 5 Then TraceFreq = MyX5
         If MyYPos = 6 Then TraceFreq = MyX
      Else
         TraceFreq = MyX
      End If
   End Function
   ''' <summary>
   ''' Checks the marker trace item matching Markers(x).Trace (0 to 5 map to MkrItem1 to MkrItem6)
   ''' and unchecks the others. A negative x leaves the menu untouched.
   ''' </summary>
   Public Sub SetActiveMenuMkr(ByRef x As Short, ByRef delta As Boolean)
      If x >= 0 Then
         If delta = False Then
            Dim tr As Short = Markers(x).Trace
            If tr = 0 Then MkrItem1.Checked = True Else MkrItem1.Checked = False
            If tr = 1 Then MkrItem2.Checked = True Else MkrItem2.Checked = False
            If tr = 2 Then MkrItem3.Checked = True Else MkrItem3.Checked = False
            If tr = 3 Then MkrItem4.Checked = True Else MkrItem4.Checked = False
            If tr = 4 Then MkrItem5.Checked = True Else MkrItem5.Checked = False
            If tr = 5 Then
               MkrItem6.Checked = True
            Else
               MkrItem6.Checked = False
            End If
         Else
            Dim tr As Short = Markers(x).Trace
            If tr = 0 Then MkrItem1.Checked = True Else MkrItem1.Checked = False
            If tr = 1 Then MkrItem2.Checked = True Else MkrItem2.Checked = False
            If tr = 2 Then MkrItem3.Checked = True Else MkrItem3.Checked = False
            If tr = 3 Then MkrItem4.Checked = True Else MkrItem4.Checked = False
            If tr = 4 Then MkrItem5.Checked = True Else MkrItem5.Checked = False
            If tr = 5 Then
               MkrItem6.Checked = True
            Else
               MkrItem6.Checked = False
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Exchanges two arrays through the shared MyZ field, using clones, so both caller variables end
   ''' up holding new arrays. Any other reference to the old arrays keeps the old data.
   ''' </summary>
   Public Sub SwapY(ByRef x() As Double, ByRef y() As Double, ByVal pos As Short)
      MyZ = CType(y.Clone, Double())
      y = CType(x.Clone, Double())
      x = CType(MyZ.Clone, Double())
      ' Only SwapY records the new slot in MyYPos, so every trace swap must go through it.
      MyYPos = pos
   End Sub
   ''' <summary>
   ''' Exchanges two frequency arrays through a local copy. It leaves MyYPos unchanged, so it must
   ''' be paired with a SwapY on the matching Y arrays.
   ''' </summary>
   Public Sub SwapX(ByRef x() As Double, ByRef y() As Double)
      Dim MyZ() As Double = y.Clone
      y = CType(x.Clone, Double())
      x = MyZ
   End Sub


   ''' <summary>
   ''' Picks a color by trace number rather than by slot. Slot drawpos holds trace 1 when it equals
   ''' MyYPos, and slot 1 (MyY) holds trace MyYPos. Example: with MyYPos 3, slot 3 gets TraceAColor
   ''' and slot 1 gets TraceCColor. Each empty configured color falls back to a fixed default. A
   ''' drawpos outside 1 to 6 matches no branch and returns an empty Color.
   ''' </summary>
   Public Function GetColor(ByVal ypos As Short, ByVal drawpos As Short) As Color
      If drawpos = MyYPos Then
         If Not TraceAColor.IsEmpty Then
            GetColor = TraceAColor
         Else
            GetColor = Color.Yellow
         End If
      ElseIf drawpos = 1 And MyYPos = 2 Or (drawpos = 2 And MyYPos <> 2) Then
         If Not TraceBColor.IsEmpty Then
            GetColor = TraceBColor
         Else
            GetColor = Color.LightGreen
         End If
      ElseIf drawpos = 1 And MyYPos = 3 Or (drawpos = 3 And MyYPos <> 3) Then
         If Not TraceCColor.IsEmpty Then
            GetColor = TraceCColor
         Else
            GetColor = Color.Turquoise
         End If
      ElseIf drawpos = 1 And MyYPos = 4 Or (drawpos = 4 And MyYPos <> 4) Then
         If Not TraceDColor.IsEmpty Then
            GetColor = TraceDColor
         Else
            GetColor = Color.LightCoral
         End If
      ElseIf drawpos = 1 And MyYPos = 5 Or (drawpos = 5 And MyYPos <> 5) Then
         If Not TraceEColor.IsEmpty Then
            GetColor = TraceEColor
         Else
            GetColor = Color.DarkGoldenrod
         End If
      ElseIf drawpos = 1 And MyYPos = 6 Or (drawpos = 6 And MyYPos <> 6) Then
         If Not TraceFColor.IsEmpty Then
            GetColor = TraceFColor
         Else
            GetColor = Color.Orange
         End If
     End If
   End Function

   ''' <summary>
   ''' Converts Y in place, so the caller's array holds the converted values afterwards.
   ''' </summary>
   Public Sub ConvertToDbM(ByVal iUnits As Integer, ByVal Y() As Double)
      If iUnits = AmplitudeUnits.V Or iUnits = AmplitudeUnits.W Then
         Dim I As Short
         ' For V and W units every value is divided by 1.0E+12 before the common conversion below.
         For I = 0 To Y.Length - 1 : Y(I) = Y(I) / 1.0E+12 : Next I
      End If

      Dim N As Short
      For N = 0 To Y.Length - 1
         ' Each point goes through modPlots.Convert2Units with the given units and the fixed
         ' arguments 0 and 50.
         Y(N) = modPlots.Convert2Units(Y(N), iUnits, 0, 50)
      Next
   End Sub
   ''' <summary>
   ''' Moves the marker whose 1-based number is in the clicked item's Tag to the frequency of the
   ''' lowest point of the active trace. It then refreshes the marker table and redraws. It does
   ''' nothing while MyY is Nothing.
   ''' </summary>
   Public Sub MarkerToValley(ByVal sender As Object)
      Dim i As Short
      Dim PowerLow As Double
      Dim Loc As Short
      If MyY IsNot Nothing Then
         PowerLow = Double.MaxValue
         For i = 0 To MyY.Length - 1
            ' A strict comparison keeps the first minimum on ties. Example: for MyY {-40, -72,
            ' -55, -72}, Loc ends at 1 and the marker goes to MyX(1).
            If PowerLow > MyY(i) Then
               PowerLow = MyY(i)
               Loc = i
            End If
         Next i
         Dim item As MenuItem = sender
         ' Tag holds the marker number starting at 1, so Tag-1 indexes Markers and
         ' markerTableModel. Fixed markers go through their own setter.
         If (Markers(item.Tag - 1).State And MarkerState.Fixed) = MarkerState.Fixed Then
            SetMarker2Freq_FixedMarker(MyX(Loc), item.Tag - 1)
         Else
            SetMarker2Freq(MyX(Loc), item.Tag - 1)

         End If

         Me(item.Tag) = True
         markerTableModel(item.Tag - 1).XValue = Markers(item.Tag - 1).Freq
         markerTableModel(item.Tag - 1).YValue = Markers(item.Tag - 1).Power
         ' A marker switched off in the table is turned to Position mode so the moved marker shows
         ' there.
         If markerTableModel(item.Tag - 1).MarkerMode = IXREMEX.MarkerMode.Off Then
            markerTableModel(item.Tag - 1).MarkerMode = IXREMEX.MarkerMode.Position
         End If
         UpdateMarkerTableValues()
         markerTable.NotifyDataSourceChanged()
         AutoRedraw = True
      End If
   End Sub
   ''' <summary>
   ''' Mirror of MarkerToValley, seeking the highest point of the active trace. A strict comparison
   ''' keeps the first maximum on ties.
   ''' </summary>
   Public Sub MarkerToPeak(ByVal sender As Object)
      Dim i As Short
      Dim PowerHigh As Double
      Dim Loc As Short
      If MyY IsNot Nothing Then
         ' Starting from Double.MinValue, any finite sample replaces it, so Loc always lands on a
         ' real point of a non-empty trace.
         PowerHigh = Double.MinValue
         For i = 0 To MyY.Length - 1
            If PowerHigh < MyY(i) Then
               PowerHigh = MyY(i)
               Loc = i
            End If
         Next i
         Dim item As MenuItem = sender
         Dim imkrref = CInt(item.Tag) - 1
         If (Markers(imkrref).State And MarkerState.Fixed) = MarkerState.Fixed Then
            SetMarker2Freq_FixedMarker(MyX(Loc), item.Tag - 1)
         Else
            SetMarker2Freq(MyX(Loc), item.Tag - 1)
         End If

         Me(item.Tag) = True
         markerTableModel(imkrref).XValue = Markers(imkrref).Freq
         markerTableModel(imkrref).YValue = Markers(imkrref).Power
         If markerTableModel(imkrref).MarkerMode = IXREMEX.MarkerMode.Off Then
            markerTableModel(imkrref).MarkerMode = IXREMEX.MarkerMode.Position
         End If
         UpdateMarkerTableValues()
         markerTable.NotifyDataSourceChanged()
         AutoRedraw = True
      End If
   End Sub

   Private Sub markerModeMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles markerModeMenu.ItemClicked
      Console.WriteLine(e.ClickedItem.Text)
      Dim mode As MarkerMode
      ' Item text selects the mode. Text matching none of the four leaves mode at its default
      ' value, and that value is still passed on.
      If e.ClickedItem.Text = "Normal" Then
         mode = MarkerMode.Position
      ElseIf e.ClickedItem.Text = "Delta" Then
         mode = MarkerMode.Delta
      ElseIf e.ClickedItem.Text = "Fixed" Then
         mode = MarkerMode.Fixed
      ElseIf e.ClickedItem.Text = "Off" Then
         mode = MarkerMode.Off

      End If
      ' editMarkerNum names the marker being edited; it is set outside this handler.
      markerTable.UpdateMarkerMode(editMarkerNum, mode)
   End Sub
   ''' <summary>
   ''' Asks for a new title with the current one prefilled. InputBox returns an empty string on
   ''' cancel, so cancel and blank input both keep the old title.
   ''' </summary>
   Private Sub TitleChange()
      Dim BoxTitle As String
      BoxTitle = InputBox("Enter a new title for this screen", "Enter Title", sTitle)
      ' Comparing against "" is true for any non-empty string.
      If BoxTitle > "" Then
         sTitle = BoxTitle
         AutoRedraw = True

         RaiseEvent TitleChanged(Me, New EventArgs())
         bIHaveChanged = True
      End If
   End Sub

   ''' <summary>
   ''' Same flow as TitleChange for the subtitle; it raises the same TitleChanged event.
   ''' </summary>
   Private Sub SubTitleChange()
      Dim BoxTitle As String
      BoxTitle = InputBox("Enter a new subtitle for this measurement", "Enter Subtitle", sSubtitle)
      If BoxTitle > "" Then
         sSubtitle = BoxTitle
         AutoRedraw = True

         RaiseEvent TitleChanged(Me, New EventArgs())
         bIHaveChanged = True
      End If
   End Sub

   ''' <summary>
   ''' The new name is always written to the registry for later sessions. The view's own name and
   ''' its #OPERATOR_NAME parameter are set only when no name is held yet.
   ''' </summary>
   Private Sub OperatorNameChange()
      Dim sNewOperatorName As String
      sNewOperatorName = InputBox("Enter a new Operator Name for this measurement", "Enter Operator Name", sOperatorName)
      If sNewOperatorName > "" Then
         If String.IsNullOrEmpty(sOperatorName) Then
            sOperatorName = sNewOperatorName
            InsertParameter("#OPERATOR_NAME", sOperatorName, True)
            bIHaveChanged = True
         End If
         ' OpenSubKey returns Nothing when the key is absent, and SetValue then throws. Any such
         ' failure is swallowed here, so the dialog still completes.
         Try
            ' - Open the subkey we want.
            Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", True)

            ' - Assign a string value to the key.
            regKey.SetValue("Operator Name", sNewOperatorName)

            ' - Flush, not Close: under Mono, closing this second writable handle marks the view's key deleted.
            regKey.Flush()
         Catch ex As System.Exception
            ' Do nothing
         End Try
         AutoRedraw = True
      End If
   End Sub

   ''' <summary>
   ''' Same flow as OperatorNameChange for the tower name: the registry always gets the new value,
   ''' but sTowerName and #TOWER_NAME are set only when still empty.
   ''' </summary>
   Private Sub TowerNameChange()
      Dim sNewTowerName As String
      sNewTowerName = InputBox("Enter a new Tower Name for this measurement", "Enter Tower Name", sTowerName)
      If sNewTowerName > "" Then
         If (String.IsNullOrEmpty(sTowerName)) Then
            sTowerName = sNewTowerName
            InsertParameter("#TOWER_NAME", sTowerName, True)
            bIHaveChanged = True
         End If
         Try
            ' - Open the subkey we want.
            Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", True)

            ' - Assign a string value to the key.
            regKey.SetValue("Tower Name", sNewTowerName)

            ' - Flush, not Close: under Mono, closing this second writable handle marks the view's key deleted.
            regKey.Flush()
         Catch ex As System.Exception
            ' Do nothing
         End Try
         AutoRedraw = True
      End If
   End Sub
   ''' <summary>
   ''' Each File menu item simply opens the matching input prompt.
   ''' </summary>
   Private Sub menuFileOperatorName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileOperatorName.Click
      OperatorNameChange()
   End Sub

   Private Sub menuFileTowerName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileTowerName.Click
      TowerNameChange()
   End Sub

   Private Sub menuFileTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileTitle.Click
      TitleChange()
   End Sub

   Private Sub menuFileSubtitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSubtitle.Click
      SubTitleChange()
   End Sub
   ''' <summary>
   ''' Loads colors from the current user's registry key. A color is replaced only when its value
   ''' exists; absent values keep the current color, and empty trace colors later fall back to the
   ''' defaults in GetColor.
   ''' </summary>
   Private Sub ReadMarkerLimitColors()
      Dim regKey As Microsoft.Win32.RegistryKey

      ' CreateSubKey makes sure the key exists, so the read-only OpenSubKey that follows finds it.
      regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CYRIREX\CurrentApp")
      regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", False)

      If Not (regKey.GetValue("ActiveMarkerColor") Is Nothing) Then
         ' Stored values are hex digits without the leading "#", which is added before parsing.
         ' Example: "FF0000" becomes "#FF0000", which ColorTranslator.FromHtml reads as red.
         ActiveMkrColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("ActiveMarkerColor", ActiveMkrColor)))
      End If
      If Not (regKey.GetValue("InActiveMarkerColor") Is Nothing) Then
         InActiveMkrColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("InActiveMarkerColor", InActiveMkrColor)))
      End If
      If Not (regKey.GetValue("UpperLimitLineColor") Is Nothing) Then
         UpperLimitLineColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("UpperLimitLineColor", UpperLimitLineColor)))
      End If
      If Not (regKey.GetValue("LowerLimitLineColor") Is Nothing) Then
         LowerLimitLineColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("LowerLimitLineColor", LowerLimitLineColor)))
      End If
      If Not (regKey.GetValue("TraceAColor") Is Nothing) Then
         TraceAColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceAColor", TraceAColor)))
      End If
      If Not (regKey.GetValue("TraceBColor") Is Nothing) Then
         TraceBColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceBColor", TraceBColor)))
      End If
      If Not (regKey.GetValue("TraceCColor") Is Nothing) Then
         TraceCColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceCColor", TraceCColor)))
      End If
      If Not (regKey.GetValue("TraceDColor") Is Nothing) Then
         TraceDColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceDColor", TraceDColor)))
      End If
      If Not (regKey.GetValue("TraceEColor") Is Nothing) Then
         TraceEColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceEColor", TraceEColor)))
      End If
      If Not (regKey.GetValue("TraceFColor") Is Nothing) Then
         TraceFColor = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("TraceFColor", TraceFColor)))
      End If
      If Not (regKey.GetValue("ChildWindowBackColor") Is Nothing) Then    'External sub form color
         ChildWindowBackClr = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("ChildWindowBackColor", ChildWindowBackClr)))
      End If
      If Not (regKey.GetValue("ChangeGraphTextColor") Is Nothing) Then       'Default Graph Text color
         ChangeTextClr = ColorTranslator.FromHtml("#" + CStr(regKey.GetValue("ChangeGraphTextColor", ChangeTextClr)))
      End If

      regKey.Close()
   End Sub
   ''' <summary>
   ''' Colors must be read before SetUpControl and DrawLimitLines, so that both draw with the new
   ''' values.
   ''' </summary>
   Public Sub SetMarkerColors()
      ReadMarkerLimitColors()
      SetUpControl()
      DrawLimitLines()

   End Sub

   ''' <summary>
   ''' Preset and limit-line menu items forward straight to the routines that do the saving and
   ''' loading.
   ''' </summary>
   Private Sub menuSavePreset_Click(sender As Object, e As EventArgs) Handles menuSavePreset.Click
      SavePreset()
   End Sub

   Private Sub menuLoadPreset_Click(sender As Object, e As EventArgs) Handles menuLoadPreset.Click
      LoadPreset()
   End Sub

   Private Sub menuSaveLimitLines_Click(sender As Object, e As EventArgs) Handles menuSaveLimitLines.Click
      SaveLimitLines()
   End Sub

   Private Sub menuLoadLimitLines_Click(sender As Object, e As EventArgs) Handles menuLoadLimitLines.Click
      LoadLimitLinePreset()
   End Sub
   ''' <summary>
   ''' Joins a setting's value and unit with one space, e.g. value 10 and unit MHz give "10 MHz".
   ''' The setting is looked up twice.
   ''' </summary>
   Public Function GetSpectrumSettingsDisplayString(settingId As String) As String
      Return ixremexModel.GetSpectrumSetting(settingId).value & " " & ixremexModel.GetSpectrumSetting(settingId).unit
   End Function
End Class
